' Computes withholding tax, employment subsidy, credits and related amounts for one worker and
' period, and writes each result into the Total of an entry in the concept collection, looked up
' by codes such as "IMP1", "51" or "51B". d_51_ISPT_SA_ projects the period's taxable pay to a
' 30.4166-day month, prices it against three tax tables and scales tax, subsidy and credit back to
' the period's days. The Reglamento 86 and 79 methods derive a proportional tax on extra pay from
' an effective rate on a monthly salary, and most other methods only let a captured amount (Cap1,
' Cap2 or Cap3) replace a total and clear Exento and Gravado. Some methods depend on each other's
' results: 51F is computed from 51J's total, and the special-period branch in d_51x_REGLAMENTO_86_
' zeroes totals that d_51_ISPT_SA_ writes, so call order changes the outcome. Each method catches
' any exception raised inside its Try block, shows it in a message box and leaves totals already
' written in place; none returns a value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the period's tax (IMP1), subsidy (SUBS, SUBN) and credit (CRED) from PGR1 and the
    ''' day counts, then puts a positive net into 51 and a zero or negative net into 51A. It writes
    ''' to PGR1's Total too when PGR1 has a captured amount.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mPERIODO2 As CLS_PERIODO = mPERIODO
        Dim mTABLA_ISPT As DataTable
        Try
            'LIMITE INFERIOR, CUOTA FIJA, PORCENTAJE, SUBSIDIO
            Dim dLimiteInferior As Double
            Dim dCuotaFija As Double
            Dim dPorcentaje As Double
            Dim dImporteGravado As Double
            Dim dIsptResultante As Double
            Dim dLimiteInferior2 As Double
            Dim dCuotaFija2 As Double
            Dim dPorcentaje2 As Double

            'ayudante
            Dim dImporteSubsidio As Double
            Dim dImpuesto As Double
            Dim dCredito As Double
            Dim dISPT As Double
            Dim dNeto As Double

            Dim dDiasPeriodo As Double = gPARAMS02.DiasProyecta

            ' The fixed 30.4166 takes the place of the parameter value read just above, so both
            ' the monthly projection and every scaling back to period amounts use it.
            dDiasPeriodo = 30.4166

            Dim dTotalDias As Double

            ' Days paid plus pending days form the period length. A zero sum is handled only after
            ' the PGR1 overrides below.
            dTotalDias = mCONCEPTOS2.Item("DNOM").Total + mCONCEPTOS2.Item("DPEND").Total

            Dim dJapi As Double
            ' Projects the period's taxable pay to a month. For example, 3,000 over 15 days is
            ' 200 a day, times 30.4166 gives 6,083.32. Double division does not throw, so zero
            ' days gives Infinity or NaN here, and the projection is set to zero below.
            dJapi = mCONCEPTOS2.Item("PGR1").Total / dTotalDias * dDiasPeriodo

            ' A nonzero captured amount on PGR1 is written into the collection's Total and the
            ' projection is redone from it. Cap1 wins over Cap2, Cap2 over Cap3, and all zero
            ' keeps the computed total; Capturado is not checked here.
            If Not mCONCEPTOS2.Item("PGR1").Cap1 = 0 Then
                mCONCEPTOS2.Item("PGR1").Total = mCONCEPTOS2.Item("PGR1").Cap1
                dJapi = mCONCEPTOS2.Item("PGR1").Total / dTotalDias * dDiasPeriodo
            ElseIf Not mCONCEPTOS2.Item("PGR1").Cap2 = 0 Then
                mCONCEPTOS2.Item("PGR1").Total = mCONCEPTOS2.Item("PGR1").Cap2
                dJapi = mCONCEPTOS2.Item("PGR1").Total / dTotalDias * dDiasPeriodo
            ElseIf Not mCONCEPTOS2.Item("PGR1").Cap3 = 0 Then
                mCONCEPTOS2.Item("PGR1").Total = mCONCEPTOS2.Item("PGR1").Cap3
                dJapi = mCONCEPTOS2.Item("PGR1").Total / dTotalDias * dDiasPeriodo

            End If

            ' Comes after the overrides so it also cancels any Infinity or NaN they produced; with
            ' a zero projection the table lookups below receive 0.
            If dTotalDias = 0 Then dJapi = 0

            ' The same projected amount selects a row from each table: 113 feeds the tax, 114 the
            ' subsidy and 115 the credit.
            Dim objImpuesto113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dJapi)

            Dim objImpuesto114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dJapi)

            Dim objImpuesto115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dJapi)

            dLimiteInferior = objImpuesto113.LimiteInferior
            dCuotaFija = objImpuesto113.CuotaFija
            dPorcentaje = objImpuesto113.Excedente / 100


            ' Tariff on the monthly amount: excess over the lower limit times the rate plus the
            ' fixed fee. With 6,083.32, a lower limit of 5,000, 10% and a fee of 300, the tax is
            ' 108.33 + 300 = 408.33.
            dIsptResultante = (dJapi - dLimiteInferior) * dPorcentaje + dCuotaFija

            ' Scales the monthly tax back to the period: 408.33 / 30.4166 * 15 days gives about
            ' 201.37.
            mCONCEPTOS2.Item("IMP1").Total = dIsptResultante / dDiasPeriodo * dTotalDias

            ' Unlike PGR1 and CRED, IMP1 takes a captured amount only when it is marked Capturado.
            If mCONCEPTOS2.Item("IMP1").Capturado = True Then
                If Not mCONCEPTOS2.Item("IMP1").Cap1 = 0 Then
                    mCONCEPTOS2.Item("IMP1").Total = mCONCEPTOS2.Item("IMP1").Cap1
                ElseIf Not mCONCEPTOS2.Item("IMP1").Cap2 = 0 Then
                    mCONCEPTOS2.Item("IMP1").Total = mCONCEPTOS2.Item("IMP1").Cap2
                ElseIf Not mCONCEPTOS2.Item("IMP1").Cap3 = 0 Then
                    mCONCEPTOS2.Item("IMP1").Total = mCONCEPTOS2.Item("IMP1").Cap3
                End If
            End If


            dLimiteInferior2 = objImpuesto114.LimiteInferior
            dCuotaFija2 = objImpuesto114.CuotaFija
            dPorcentaje2 = objImpuesto114.Excedente / 100

            ' The excess over the 114 lower limit is multiplied by both the 113 rate and the 114
            ' rate, the 114 fee is added, and FactorSubcidio scales the result.
            dImpuesto = ((dJapi - dLimiteInferior2) * dPorcentaje * dPorcentaje2 + dCuotaFija2) * gPARAMS02.FactorSubcidio


            mCONCEPTOS2.Item("SUBS").Total = dImpuesto / dDiasPeriodo * dTotalDias


            ' SUBN gets the part of the same subsidy amount left out by FactorSubcidio. With a
            ' subsidy of 100 before the factor and a factor of 0.6, dImpuesto is 60 and SUBN is 40
            ' before scaling to the period.
            mCONCEPTOS2.Item("SUBN").Total = ((dJapi - dLimiteInferior2) * dPorcentaje * dPorcentaje2 + dCuotaFija2 - dImpuesto) / dDiasPeriodo * dTotalDias

            ' The credit is the 115 row's fixed fee alone, scaled to the period's days; a nonzero
            ' captured amount replaces it even when CRED is not marked Capturado.
            dCredito = objImpuesto115.CuotaFija
            mCONCEPTOS2.Item("CRED").Total = dCredito / dDiasPeriodo * dTotalDias

            If Not mCONCEPTOS2.Item("CRED").Cap1 = 0 Then
                mCONCEPTOS2.Item("CRED").Total = mCONCEPTOS2.Item("CRED").Cap1
            ElseIf Not mCONCEPTOS2.Item("CRED").Cap2 = 0 Then
                mCONCEPTOS2.Item("CRED").Total = mCONCEPTOS2.Item("CRED").Cap2
            ElseIf Not mCONCEPTOS2.Item("CRED").Cap3 = 0 Then
                mCONCEPTOS2.Item("CRED").Total = mCONCEPTOS2.Item("CRED").Cap3
            End If

            ' Uses the totals after any overrides, so a captured IMP1 or CRED flows into 51 and
            ' 51A.
            dNeto = mCONCEPTOS2.Item("IMP1").Total - (mCONCEPTOS2.Item("SUBS").Total + mCONCEPTOS2.Item("CRED").Total)

            ' Only one of 51 and 51A is nonzero here. With IMP1 200, SUBS 50 and CRED 250, dNeto
            ' is -100, so 51 is 0 and 51A is -100; a net of exactly 0 lands in 51A.
            If dNeto > 0 Then
                mCONCEPTOS2.Item("51").Total = dNeto
                mCONCEPTOS2.Item("51A").Total = 0
            Else
                mCONCEPTOS2.Item("51").Total = 0
                mCONCEPTOS2.Item("51A").Total = dNeto
            End If

            ' 51 takes a captured amount only when marked Capturado, while 51A below takes any
            ' nonzero one, so after overrides both may be nonzero.
            If mCONCEPTOS2.Item("51").Capturado = True Then
                If Not mCONCEPTOS2.Item("51").Cap1 = 0 Then
                    mCONCEPTOS2.Item("51").Total = mCONCEPTOS2.Item("51").Cap1
                ElseIf Not mCONCEPTOS2.Item("51").Cap2 = 0 Then
                    mCONCEPTOS2.Item("51").Total = mCONCEPTOS2.Item("51").Cap2
                ElseIf Not mCONCEPTOS2.Item("51").Cap3 = 0 Then
                    mCONCEPTOS2.Item("51").Total = mCONCEPTOS2.Item("51").Cap3
                End If
            End If

            If Not mCONCEPTOS2.Item("51A").Cap1 = 0 Then
                mCONCEPTOS2.Item("51A").Total = mCONCEPTOS2.Item("51A").Cap1
            ElseIf Not mCONCEPTOS2.Item("51A").Cap2 = 0 Then
                mCONCEPTOS2.Item("51A").Total = mCONCEPTOS2.Item("51A").Cap2
            ElseIf Not mCONCEPTOS2.Item("51A").Cap3 = 0 Then
                mCONCEPTOS2.Item("51A").Total = mCONCEPTOS2.Item("51A").Cap3
            End If


        Catch ex As Exception
            ' The message names the worker's key; steps after the failing one are skipped and the
            ' totals already written stay.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds 51B from the tax on the parts of concepts 30, 21 and 29 flagged with Reglamento 86,
    ''' using the extra tax that a 30-day share of each adds to a monthly salary. It also zeroes
    ''' 51A, 51, IMP1 and CRED in special periods.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim impuestoPERIODO As New CLS_IMPUESTOS
        Dim impuestoANUAL As New CLS_IMPUESTOS
        Dim impuestoPROPOR As New CLS_IMPUESTOS
        Try
            'L )REGLAMENTO DE PROPORCIONAL DEL AGUINALDO (ART. 86 RLISR)
            '51B. ISR CORRESPONDIENTE A LOS IMPORTE EXENTOS
            '1RO CALCULAR IMPUESTO DEL SALARIO
            'AQUI SACAR PROPORCIONAL

            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim salarioDiario As Double

            Dim salarioAcumulado2, salarioPropor0 As Double
            Dim salarioPropor, porcentajeTasaReal, impuestoProporcional3 As Double
            Dim impuestoProporcional2 As Double = 0
            Dim impuestoProporcional As Double = 0
            Dim impuestoProporcional1 As Double = 0

            Dim DiasInt As Integer

            ' A fixed 30 days both builds the monthly salary and takes each concept's 30/365
            ' share.
            DiasInt = 30

            salarioDiario = mTRABAJADOR.SueldoDiario * DiasInt
            ' The tax on the monthly salary alone is the baseline subtracted for each of the three
            ' concepts.
            impuestoPERIODO.CalculoReglamento113SinSubsEmp_(salarioDiario)

            If mCONCEPTOS2.Item("30").Reglamento = 86 Then
                If mCONCEPTOS2.Item("51B").Capturado = True Then
                    ' A captured 51B uses Cap1 only, with no Cap2 or Cap3 fallback.
                    impuestoProporcional = mCONCEPTOS2.Item("51B").Cap1
                Else
                    ' Only the taxable part (total minus exempt) is spread: 7,300 taxable gives
                    ' 7,300 / 365 * 30 = 600 for the month.
                    salarioAcumulado2 = mCONCEPTOS2.Item("30").Total - mCONCEPTOS2.Item("EX30").Total
                    salarioPropor0 = salarioAcumulado2 / 365 * DiasInt

                    salarioPropor = salarioDiario + salarioPropor0

                    impuestoANUAL.CalculoReglamento113SinSubsEmp_(salarioPropor)

                    ' Extra tax caused by adding the monthly share to the salary.
                    impuestoProporcional3 = impuestoANUAL.ISPT - impuestoPERIODO.ISPT

                    ' Avoids dividing by zero when the concept has no taxable amount; a negative
                    ' share, when the exempt part exceeds the total, is not guarded.
                    If Not salarioPropor0 = 0 Then
                        porcentajeTasaReal = impuestoProporcional3 / salarioPropor0

                        ' The effective rate is applied to the whole taxable amount, not to the
                        ' share. If 600 adds 60 of tax, the rate is 0.1 and 7,300 yields 730.
                        impuestoProporcional = salarioAcumulado2 * porcentajeTasaReal

                    Else
                        impuestoProporcional = 0
                    End If

                    ' Drops concept 30's proportional tax when 890Z or 590Z is captured with a
                    ' nonzero Cap1. VB's And and Or evaluate both sides, so every item lookup
                    ' runs.
                    If (mCONCEPTOS2.Item("890Z").Capturado Or mCONCEPTOS2.Item("590Z").Capturado) And (Not mCONCEPTOS2.Item("890Z").Cap1 = 0 Or Not mCONCEPTOS2.Item("590Z").Cap1 = 0) Then
                        impuestoProporcional = 0
                    End If
                End If
            Else
                impuestoProporcional = 0
            End If


            If mCONCEPTOS2.Item("21").Reglamento = 86 Then

                ' Concept 21 follows the same steps as concept 30 with EX21 as its exempt part,
                ' but with no captured-51B shortcut and no 890Z/590Z check.
                salarioAcumulado2 = mCONCEPTOS2.Item("21").Total - mCONCEPTOS2.Item("EX21").Total
                salarioPropor0 = salarioAcumulado2 / 365 * DiasInt

                salarioPropor = salarioDiario + salarioPropor0

                ' impuestoPROPOR is reused for concept 29, so its ISPT is read right after each
                ' calculation.
                impuestoPROPOR.CalculoReglamento113SinSubsEmp_(salarioPropor)

                impuestoProporcional3 = impuestoPROPOR.ISPT - impuestoPERIODO.ISPT

                If Not salarioPropor0 = 0 Then
                    porcentajeTasaReal = impuestoProporcional3 / salarioPropor0

                    impuestoProporcional1 = salarioAcumulado2 * porcentajeTasaReal

                Else
                    impuestoProporcional1 = 0
                End If
            Else
                impuestoProporcional1 = 0
            End If

            If mCONCEPTOS2.Item("29").Reglamento = 86 Then

                ' Concept 29's whole total is spread, with no exempt amount subtracted.
                salarioAcumulado2 = mCONCEPTOS2.Item("29").Total


                salarioPropor0 = salarioAcumulado2 / 365 * DiasInt

                salarioPropor = salarioDiario + salarioPropor0

                impuestoPROPOR.CalculoReglamento113SinSubsEmp_(salarioPropor)

                impuestoProporcional3 = impuestoPROPOR.ISPT - impuestoPERIODO.ISPT

                If Not salarioPropor0 = 0 Then
                    porcentajeTasaReal = impuestoProporcional3 / salarioPropor0

                    impuestoProporcional2 = salarioAcumulado2 * porcentajeTasaReal

                Else
                    impuestoProporcional2 = 0
                End If
            Else
                impuestoProporcional2 = 0
            End If


            ' A captured 51B takes Cap1 and discards the sums computed above; otherwise the three
            ' parts are added.
            If mCONCEPTOS2.Item("51B").Capturado Then
                mCONCEPTOS2.Item("51B").Total = mCONCEPTOS2.Item("51B").Cap1
            Else
                mCONCEPTOS2.Item("51B").Total = impuestoProporcional + impuestoProporcional1 + impuestoProporcional2
                ' A negative sum, possible when a share lowers the tax or a negative share gets
                ' through, is floored at zero.
                If mCONCEPTOS2.Item("51B").Total < 0 Then mCONCEPTOS2.Item("51B").Total = 0
            End If


            'AJUSTE PARA ESPECIAL
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' Only when IsEspecial is set and IsEspecial2 is not. Run after d_51_ISPT_SA_,
                ' this clears its results; SUBS and SUBN are left as they are.
                mCONCEPTOS2.Item("51A").Total = 0
                mCONCEPTOS2.Item("51").Total = 0
                mCONCEPTOS2.Item("IMP1").Total = 0
                mCONCEPTOS2.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            ' The message gives only the method's label, not the worker.
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C to the tax on PGR3 at the effective rate of the worker's monthly salary for the
    ''' calendar month the period starts in.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION
                                    )
        Dim impuestoANUAL As New CLS_IMPUESTOS
        Try
            'L ) REGLAMENTO DE PROPORCIONAL DEL AGUINALDO (ART. 79 RLISR)
            'En este caso se debe de sacar proporcional la retención de ISR del mes

            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51C")


            ' Here all three caps being zero sets 51C to 0 rather than keeping an earlier total.
            If mCONCEPTO.Capturado = True Then
                If Not mCONCEPTO.Cap1 = 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf Not mCONCEPTO.Cap2 = 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf Not mCONCEPTO.Cap3 = 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Month length comes from the period's start date: a period starting in February
                ' 2024 uses 29 days.
                Dim DiasInt As Integer = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                Dim salarioDiario As Double = mTRABAJADOR.SueldoDiario * DiasInt

                impuestoANUAL.CalculoReglamento113SinSubsEmp_(salarioDiario)

                Dim porcentajeTasaReal As Double

                ' Daily pay 500 over 31 days gives 15,500; if its tax is 1,550 the rate is 0.1. A
                ' zero salary makes the rate NaN or Infinity with no exception.
                porcentajeTasaReal = impuestoANUAL.ISPT / salarioDiario

                Dim PGR3 As Double = mCONCEPTOS.Item("PGR3").Total

                ' With PGR3 at 2,000 and a rate of 0.1, 51C becomes 200.
                Dim impuestoProporcional As Double = PGR3 * porcentajeTasaReal

                ' A negative result goes to concept 800 as a positive amount and 51C is set to 0.
                If impuestoProporcional < 0 Then
                    mCONCEPTOS.Item("800").Total = impuestoProporcional * -1
                    mCONCEPTO.Total = 0
                Else
                    mCONCEPTO.Total = impuestoProporcional
                End If
            End If




        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Consumes a captured 51D amount once, moving its value to 890Z or 590Z and then clearing 51D.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                         )
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If mCONCEPTO.Capturado = True Then
                If Not mCONCEPTO.Cap1 = 0 Then
                    ' The sign picks the target: -1,200 puts 1,200 in 890Z and 1,200 puts 1,200 in
                    ' 590Z; a zero Cap1 writes neither.
                    If mCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = mCONCEPTO.Cap1 * -1
                    ElseIf mCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = mCONCEPTO.Cap1
                    End If
                End If

                ' Clearing every field and Capturado means a second call finds nothing to move, so
                ' 890Z or 590Z is not written again.
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    '51B. ISR CORRESPONDIENTE A LOS IMPORTE EXENTOS

    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' 51B takes the first nonzero of Cap1, Cap2, Cap3 whether or not it is marked
            ' Capturado; all zero keeps its current total.
            If Not mCONCEPTOS2.Item("51B").Cap1 = 0 Then
                mCONCEPTOS2.Item("51B").Total = mCONCEPTOS2.Item("51B").Cap1
            ElseIf Not mCONCEPTOS2.Item("51B").Cap2 = 0 Then
                mCONCEPTOS2.Item("51B").Total = mCONCEPTOS2.Item("51B").Cap2
            ElseIf Not mCONCEPTOS2.Item("51B").Cap3 = 0 Then
                mCONCEPTOS2.Item("51B").Total = mCONCEPTOS2.Item("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a captured Cap1, or else takes instalments from the worker's 51C balances.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION
                                            )
        Try
            ' A captured 51C with a zero Cap1 is set to 0, not left at its computed value.
            If mCONCEPTOS.Item("51C").Capturado = True Then
                If Not mCONCEPTOS.Item("51C").Cap1 = 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                Dim mSAL As CLS_SALDOS
                Dim neto As Double
                If Not mSALDOS Is Nothing Then
                    ' Without balances (Nothing) nothing changes; each matching balance adds to
                    ' the existing total instead of replacing it.
                    For Each mSAL In mSALDOS
                        If mSAL.ClaveConcepto = "51C" Then
                            neto = mSAL.Saldo - mSAL.Descuento
                            ' Takes the instalment when the balance exceeds it, otherwise the
                            ' whole balance. Balance 1,000 and instalment 300 add 300 and leave
                            ' 700; balance 200 and instalment 300 add 200 and leave 0.
                            mCONCEPTOS.Item("51C").Total += IIf(neto > 0, mSAL.Descuento, mSAL.Saldo)
                            ' With more than one 51C balance, Saldo keeps only the remainder of
                            ' the last one.
                            mCONCEPTOS.Item("51C").Saldo = IIf(neto > 0, neto, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                          )
        Try
            ' 51E follows the same Cap1, Cap2, Cap3 order with no Capturado check; all zero keeps
            ' its total.
            If Not mCONCEPTOS.Item("51E").Cap1 = 0 Then
                mCONCEPTOS.Item("51E").Total = mCONCEPTOS.Item("51E").Cap1
            ElseIf Not mCONCEPTOS.Item("51E").Cap2 = 0 Then
                mCONCEPTOS.Item("51E").Total = mCONCEPTOS.Item("51E").Cap2
            ElseIf Not mCONCEPTOS.Item("51E").Cap3 = 0 Then
                mCONCEPTOS.Item("51E").Total = mCONCEPTOS.Item("51E").Cap3

            End If


        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function


    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured 51B takes Cap1 even when it is zero. Exento and Gravado are cleared
            ' either way, so 51B never counts as exempt or taxable income.
            If mCONCEPTOS2.Item("51B").Capturado = True Then
                mCONCEPTOS2.Item("51B").Total = mCONCEPTOS2.Item("51B").Cap1
            End If
            mCONCEPTOS2.Item("51B").Exento = 0
            mCONCEPTOS2.Item("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                          )
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The same capture rule for 51C, which d_51xx_REGLAMENTO_79_ and d_51C_AJUSTE_CREDITO_
            ' also write, so the last of them to run sets the total.
            If mCONCEPTOS2.Item("51C").Capturado = True Then
                mCONCEPTOS2.Item("51C").Total = mCONCEPTOS2.Item("51C").Cap1
            End If
            mCONCEPTOS2.Item("51C").Exento = 0
            mCONCEPTOS2.Item("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                          )
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The same capture rule for 51D; a 51D already cleared by d_51D_AjusteAnualIspt is no
            ' longer captured and keeps a total of 0.
            If mCONCEPTOS2.Item("51D").Capturado = True Then
                mCONCEPTOS2.Item("51D").Total = mCONCEPTOS2.Item("51D").Cap1
            End If
            mCONCEPTOS2.Item("51D").Exento = 0
            mCONCEPTOS2.Item("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                      )
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The same capture rule for 51E, which reads only Cap1, unlike
            ' d_51E_ComplementoSubsidioEmpleo.
            If mCONCEPTOS2.Item("51E").Capturado = True Then
                mCONCEPTOS2.Item("51E").Total = mCONCEPTOS2.Item("51E").Cap1
            End If
            mCONCEPTOS2.Item("51E").Exento = 0
            mCONCEPTOS2.Item("51E").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
          )
        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mTABLA_ISPT As DataTable

            'calculo de ISR
            'calculo de ISR Retenido
            'LIMITE INFERIOR, CUOTA FIJA, PORCENTAJE, SUBSIDIO
            Dim dLimiteInferior As Double
            Dim dCuotaFija As Double
            Dim dPorcentaje As Double
            Dim dImporteGravado As Double
            Dim dIsptResultante As Double

            'ayudante
            Dim dImporteSubsidio As Double
            Dim dImpuesto As Double
            Dim dCredito As Double
            Dim dISPT As Double
            Dim dNeto, isr_retenido, taxableAmount As Double

            taxableAmount = mCONCEPTOS2.Item("01A").Total
            ' A flat 10% of 01A with no capture override: 5,000 gives 500 in 51G.
            isr_retenido = taxableAmount * 0.1

            mCONCEPTOS2.Item("51G").Total = isr_retenido

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
        )
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The same capture rule for 51H: Cap1 when captured, then Exento and Gravado cleared.
            If mCONCEPTOS2.Item("51H").Capturado = True Then
                mCONCEPTOS2.Item("51H").Total = mCONCEPTOS2.Item("51H").Cap1
            End If
            mCONCEPTOS2.Item("51H").Exento = 0
            mCONCEPTOS2.Item("51H").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
        )
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The same capture rule for 51I.
            If mCONCEPTOS2.Item("51I").Capturado = True Then
                mCONCEPTOS2.Item("51I").Total = mCONCEPTOS2.Item("51I").Cap1
            End If
            mCONCEPTOS2.Item("51I").Exento = 0
            mCONCEPTOS2.Item("51I").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS2.Item("51J").Capturado = True Then
                mCONCEPTOS2.Item("51J").Total = mCONCEPTOS2.Item("51J").Cap1
            Else
                ' 16% of 01A stored as a negative amount: 5,000 gives -800 in 51J.
                mCONCEPTOS2.Item("51J").Total = mCONCEPTOS2.Item("01A").Total * 0.16 * -1
            End If

            mCONCEPTOS2.Item("51J").Exento = 0
            mCONCEPTOS2.Item("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS2.Item("51F").Capturado = True Then
                mCONCEPTOS2.Item("51F").Total = mCONCEPTOS2.Item("51F").Cap1
            Else
                ' Two thirds of 51J with the sign flipped, so this must run after 51J is set: -800
                ' gives 533.33. A positive captured 51J makes 51F negative.
                mCONCEPTOS2.Item("51F").Total = (mCONCEPTOS2.Item("51J").Total / 3 * 2) * -1
            End If
            mCONCEPTOS2.Item("51F").Exento = 0
            mCONCEPTOS2.Item("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
End Class
