' Computes per-period payroll amounts for one worker from a bracket table and a credit, then
' splits their difference into a positive concept ("51" or "51R") or a negative one ("51A" or
' "51AR"). Each of the five formulas reads current-period Totals from mCONCEPTOS and month-to-date
' AcumuladoMensual values from mANUALES, and writes its results back into Totals in mCONCEPTOS.
' The "R" variants do the same arithmetic on the R-suffixed concept codes. The day and PGR1
' concepts they read must already hold this period's values before a formula runs. Captured
' overrides (Cap1, then Cap2, then Cap3) are applied last.
Imports System.Math
Imports MINETRA.VB6.Enumeraciones
Imports LORVAVEX.ESPIRIT.BaseDeDatos
Imports LORVAVEX.ESPIRIT.SEGURIDAD
Imports LORVAVEX.ESPIRIT.CFDI.CATALOGOS


Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO
#Region "FORMULAS"

    ''' <summary>
    ''' Computes IMP1R, SUBSR, CREDR, 51R and 51AR. At month end (IsMesFin) it applies the bracket
    ''' to the real month-to-date base and subtracts what was already accumulated. In other periods
    ''' it projects the base to DiasPeriodoProyecta days, applies the bracket, and scales the result
    ''' back to the days actually worked.
    ''' </summary>
    Public Overridable Function d_51_R_ISPT_(mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lmTrabajador As CLS_TRABAJADORc
            Dim lmConceptos As CLS_COLLECTION_CONCEPTOS
            Dim lmPeriodo As CLS_PERIODO
            Dim lmConceptosAnual As CLS_COLLECTION_CONCEPTOS

            Dim importeConcepto As Double
            Dim objImpuestoSE As CLS_TABLAS_IMPUESTOS
            Dim objImpuestoCS As CLS_TABLAS_IMPUESTOS
            Dim objImpuestoCR As CLS_TABLAS_IMPUESTOS

            Dim importePGR1 As Double
            Dim importeBaseImpuesto As Double

            Dim importeLimiteInferior As Double
            Dim importeCuotaFija As Double
            Dim importeExcedente As Double

            Dim limiteInferior As Double
            Dim cuotaFija As Double
            Dim excedente As Double

            Dim DiasPeriodo As Double
            Dim DiasPeriodoProyecta As Double
            Dim DiasPeriodoAnual As Double

            lmTrabajador = mTRABAJADOR
            lmConceptos = mCONCEPTOS
            lmPeriodo = mPERIODO
            lmConceptosAnual = mANUALES


            ' DiasPeriodoProyecta comes from the shared gPARAMS02 parameters. It is the divisor at
            ' the non-month-end scaling steps and at the month-end 51AR scaling, so it must be
            ' nonzero for those results to be finite.
            DiasPeriodoProyecta = gPARAMS02.DiasProyecta

            ' Days in the current period are the sum of five day concepts. When all five are zero,
            ' the IIf choices below fall back to a base of 0.
            DiasPeriodo = lmConceptos.Item("DVIGR").Total +
                            lmConceptos.Item("DPENDR").Total +
                            lmConceptos.Item("DVACR").Total +
                            lmConceptos.Item("DIASCR").Total +
                            lmConceptos.Item("SEPDR").Total

            ' The month-to-date day count uses only three of those concepts. The next step adds
            ' the current period's days, so the value becomes days so far this month including
            ' this period.
            DiasPeriodoAnual = lmConceptosAnual.Item("DVIGR").AcumuladoMensual +
                            lmConceptosAnual.Item("DPENDR").AcumuladoMensual +
                            lmConceptosAnual.Item("DVACR").AcumuladoMensual


            DiasPeriodoAnual = DiasPeriodo + DiasPeriodoAnual

            ' All bracket work runs only when this period's PGR1R Total is positive. Otherwise the
            ' Else branch zeroes IMP1R, SUBSR and CREDR, and the split at the end then works on a
            ' base of zero.
            If lmConceptos.Item("PGR1R").Total > 0 Then

                If lmPeriodo.IsMesFin Then
                    ' IIf evaluates both arguments. Here that is harmless because nothing is
                    ' divided. The month-end base is the accumulated PGR1R plus this period's
                    ' PGR1R.
                    importePGR1 = IIf(DiasPeriodo > 0, lmConceptosAnual.Item("PGR1R").AcumuladoMensual + lmConceptos.Item("PGR1R").Total, 0)
                Else
                    ' Projects to a full DiasPeriodoProyecta span. Example: PGR1_anterior 5000,
                    ' current 5000, 15 days, DiasPeriodoProyecta 30 gives 10000 / 15 * 30 = 20000.
                    ' With 0 days the Double division yields a non-finite value, but IIf still
                    ' picks 0.
                    importePGR1 = IIf(DiasPeriodo > 0, (lmTrabajador.PGR1_anterior + lmConceptos.Item("PGR1R").Total) / DiasPeriodo * DiasPeriodoProyecta, 0)
                End If


                ' Checked without the Capturado flag. The first nonzero of Cap1, Cap2, Cap3
                ' replaces both PGR1R's Total and the base used for the lookups. If all three are
                ' zero, the base computed above is kept.
                If lmConceptos.Item("PGR1R").Cap1 <> 0 Then
                    lmConceptos.Item("PGR1R").Total = lmConceptos.Item("PGR1R").Cap1
                    importePGR1 = lmConceptos.Item("PGR1R").Total
                ElseIf lmConceptos.Item("PGR1R").Cap2 <> 0 Then
                    lmConceptos.Item("PGR1R").Total = lmConceptos.Item("PGR1R").Cap2
                    importePGR1 = lmConceptos.Item("PGR1R").Total
                ElseIf lmConceptos.Item("PGR1R").Cap3 <> 0 Then
                    lmConceptos.Item("PGR1R").Total = lmConceptos.Item("PGR1R").Cap3
                    importePGR1 = lmConceptos.Item("PGR1R").Total
                End If

                ' Each table lookup is keyed by the final base, so any PGR1R override above
                ' changes which bracket row is returned.
                objImpuestoSE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(importePGR1)
                objImpuestoCS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(importePGR1)
                objImpuestoCR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(importePGR1)

                importeLimiteInferior = objImpuestoSE.LimiteInferior
                importeCuotaFija = objImpuestoSE.CuotaFija
                ' Excedente is stored as a percentage, so 20 becomes the rate 0.2.
                importeExcedente = objImpuestoSE.Excedente / 100


                ' Bracket formula. Example: base 10000, LimiteInferior 8000, rate 0.2, CuotaFija
                ' 500 gives (2000 * 0.2) + 500 = 900.
                importeConcepto = ((importePGR1 - importeLimiteInferior) * importeExcedente) + importeCuotaFija

                If lmPeriodo.IsMesFin Then
                    ' At month end the amount for the whole month minus the IMP1R already
                    ' accumulated leaves only this period's share.
                    importeConcepto = importeConcepto - lmConceptosAnual.Item("IMP1R").AcumuladoMensual
                Else

                    ' Scales the projected amount back to this period. Example: 900 / 30 * 15 =
                    ' 450.
                    importeConcepto = (importeConcepto / DiasPeriodoProyecta) * DiasPeriodo

                End If

                lmConceptos.Item("IMP1R").Total = importeConcepto

                ' Unlike PGR1R and CREDR, IMP1R overrides apply only when the concept is flagged
                ' Capturado. The first nonzero Cap wins.
                If lmConceptos.Item("IMP1R").Capturado Then
                    If lmConceptos.Item("IMP1R").Cap1 <> 0 Then
                        lmConceptos.Item("IMP1R").Total = lmConceptos.Item("IMP1R").Cap1
                    ElseIf lmConceptos.Item("IMP1R").Cap2 <> 0 Then
                        lmConceptos.Item("IMP1R").Total = lmConceptos.Item("IMP1R").Cap2
                    ElseIf lmConceptos.Item("IMP1R").Cap3 <> 0 Then
                        lmConceptos.Item("IMP1R").Total = lmConceptos.Item("IMP1R").Cap3
                    End If
                End If

                ' SUBSR is always zero on this path, so the base below in effect nets only CREDR.
                lmConceptos.Item("SUBSR").Total = 0

                ' The credit is the CuotaFija of the row returned by GetTablaImpuestos115. Reusing
                ' importeCuotaFija overwrites the bracket fee, which is no longer needed at this
                ' point.
                importeCuotaFija = objImpuestoCR.CuotaFija


                If lmPeriodo.IsMesFin Then

                    ' At month end the credit already accumulated this month is subtracted,
                    ' leaving only this period's part.
                    importeCuotaFija = importeCuotaFija - lmConceptosAnual.Item("CREDR").AcumuladoMensual

                Else

                    ' Same back-scaling as IMP1R. Example: credit 300 over a 30-day projection and
                    ' 15 worked days gives 150.
                    importeCuotaFija = (importeCuotaFija / DiasPeriodoProyecta) * DiasPeriodo

                End If

                lmConceptos.Item("CREDR").Total = importeCuotaFija

                ' CREDR overrides are checked without the Capturado flag. The first nonzero of
                ' Cap1, Cap2, Cap3 replaces the computed credit.
                If lmConceptos.Item("CREDR").Cap1 <> 0 Then
                    lmConceptos.Item("CREDR").Total = lmConceptos.Item("CREDR").Cap1
                ElseIf lmConceptos.Item("CREDR").Cap2 <> 0 Then
                    lmConceptos.Item("CREDR").Total = lmConceptos.Item("CREDR").Cap2
                ElseIf lmConceptos.Item("CREDR").Cap3 <> 0 Then
                    lmConceptos.Item("CREDR").Total = lmConceptos.Item("CREDR").Cap3
                End If

            Else
                ' With no positive PGR1R this period, all three concepts are cleared so stale
                ' Totals do not reach the split below.
                lmConceptos.Item("IMP1R").Total = 0
                lmConceptos.Item("SUBSR").Total = 0
                lmConceptos.Item("CREDR").Total = 0

            End If


            ' Net amount is IMP1R minus (SUBSR + CREDR). Example: 450 - (0 + 150) = 300.
            importeBaseImpuesto = lmConceptos.Item("IMP1R").Total - (lmConceptos.Item("SUBSR").Total + lmConceptos.Item("CREDR").Total)


            ' A positive net goes to 51R and a negative one to 51AR. An exactly zero net writes
            ' neither, so both keep whatever Totals they already held.
            If importeBaseImpuesto > 0 Then
                lmConceptos.Item("51R").Total = importeBaseImpuesto
                lmConceptos.Item("51AR").Total = 0
            ElseIf importeBaseImpuesto < 0 Then
                lmConceptos.Item("51R").Total = 0
                lmConceptos.Item("51AR").Total = importeBaseImpuesto
            End If


            ' At month end a negative 51AR is prorated by days so far this month over
            ' DiasPeriodoProyecta. Example: -300 / 30 * 20 = -200.
            If lmPeriodo.IsMesFin And lmConceptos.Item("51AR").Total < 0 Then

                lmConceptos.Item("51AR").Total = lmConceptos.Item("51AR").Total / DiasPeriodoProyecta * DiasPeriodoAnual

            End If

            ' A captured 51R first clears 51AR, then takes the first nonzero Cap. If all Caps are
            ' zero, 51R keeps its computed Total.
            If lmConceptos.Item("51R").Capturado Then
                lmConceptos.Item("51AR").Total = 0

                If lmConceptos.Item("51R").Cap1 <> 0 Then
                    lmConceptos.Item("51R").Total = lmConceptos.Item("51R").Cap1
                ElseIf lmConceptos.Item("51R").Cap2 <> 0 Then
                    lmConceptos.Item("51R").Total = lmConceptos.Item("51R").Cap2
                ElseIf lmConceptos.Item("51R").Cap3 <> 0 Then
                    lmConceptos.Item("51R").Total = lmConceptos.Item("51R").Cap3
                End If

            End If

            ' This block runs after the 51R one, so when both concepts are Capturado, 51AR wins
            ' and 51R ends at zero.
            If lmConceptos.Item("51AR").Capturado Then
                lmConceptos.Item("51R").Total = 0

                If lmConceptos.Item("51AR").Cap1 <> 0 Then
                    lmConceptos.Item("51AR").Total = lmConceptos.Item("51AR").Cap1
                ElseIf lmConceptos.Item("51AR").Cap2 <> 0 Then
                    lmConceptos.Item("51AR").Total = lmConceptos.Item("51AR").Cap2
                ElseIf lmConceptos.Item("51AR").Cap3 <> 0 Then
                    lmConceptos.Item("51AR").Total = lmConceptos.Item("51AR").Cap3
                End If

            End If

        Catch ex As Exception
            ' Any failure, such as a missing concept code or a null table row, is only shown in a
            ' message box with the worker's Clave. Totals written before the failure stay in the
            ' collection.
            System.Windows.Forms.MessageBox.Show("d_51_R_ISPT_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Month-projection variant on the unsuffixed codes. It extends this period's PGR1 over the
    ''' remaining periods of the month, adds the month-to-date PGR1, applies the bracket and credit
    ''' to that monthly base, subtracts what was already accumulated, and spreads the remainder
    ''' evenly over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lmTrabajador As CLS_TRABAJADORc
            Dim lmConceptos As CLS_COLLECTION_CONCEPTOS
            Dim lmPeriodo As CLS_PERIODO
            Dim lmConceptosAnual As CLS_COLLECTION_CONCEPTOS

            Dim importeConcepto As Double
            Dim objImpuestoSE As CLS_TABLAS_IMPUESTOS
            Dim objImpuestoCS As CLS_TABLAS_IMPUESTOS
            Dim objImpuestoCR As CLS_TABLAS_IMPUESTOS

            Dim importePGR1 As Double
            Dim importeBaseImpuesto As Double

            Dim importeLimiteInferior As Double
            Dim importeCuotaFija As Double
            Dim importeExcedente As Double

            Dim limiteInferior As Double
            Dim cuotaFija As Double
            Dim excedente As Double

            Dim DiasPeriodo As Integer

            lmTrabajador = mTRABAJADOR
            lmConceptos = mCONCEPTOS
            lmPeriodo = mPERIODO
            lmConceptosAnual = mANUALES

            ' Remaining periods in the month, counting the current one. Example: SecuenciasMes 4
            ' and SecuenciaActual 2 give 4 - 2 + 1 = 3.
            DiasPeriodo = lmPeriodo.SecuenciasMes - lmPeriodo.SecuenciaActual + 1
            ' Clamped to at least 1 because it divides IMP1 and CRED below.
            If DiasPeriodo <= 0 Then DiasPeriodo = 1


            ' A captured PGR1 uses only Cap1, which becomes the whole monthly base with no
            ' projection or accumulation added.
            If lmConceptos.Item("PGR1").Capturado Then

                lmConceptos.Item("PGR1").Total = lmConceptos.Item("PGR1").Cap1
                importePGR1 = lmConceptos.Item("PGR1").Total

            Else

                ' Example: current PGR1 2000 times 3 remaining periods plus 4000 accumulated gives
                ' a monthly base of 10000.
                importePGR1 = lmConceptos.Item("PGR1").Total * DiasPeriodo + lmConceptosAnual.Item("PGR1").AcumuladoMensual

            End If

            ' Tested on the current Total, which is the Cap1 value when PGR1 is captured.
            If lmConceptos.Item("PGR1").Total > 0 Then


                objImpuestoSE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(importePGR1)
                objImpuestoCS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(importePGR1)
                objImpuestoCR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(importePGR1)

                ' A captured IMP1 takes Cap1 as the amount for the rest of the month. It is still
                ' divided by the remaining periods below.
                If lmConceptos.Item("IMP1").Capturado Then
                    lmConceptos.Item("IMP1").Total = lmConceptos.Item("IMP1").Cap1
                Else
                    importeLimiteInferior = objImpuestoSE.LimiteInferior
                    importeCuotaFija = objImpuestoSE.CuotaFija
                    importeExcedente = objImpuestoSE.Excedente / 100

                    importeConcepto = ((importePGR1 - importeLimiteInferior) * importeExcedente) + importeCuotaFija

                    ' Bracket amount for the projected month minus the IMP1 already accumulated
                    ' leaves what is still owed for the remaining periods.
                    lmConceptos.Item("IMP1").Total = importeConcepto - lmConceptosAnual.Item("IMP1").AcumuladoMensual

                End If

                If lmConceptos.Item("CRED").Capturado Then
                    lmConceptos.Item("CRED").Total = lmConceptos.Item("CRED").Cap1
                Else

                    importeCuotaFija = objImpuestoCR.CuotaFija

                    ' Credit for the projected month minus the CRED already accumulated, on the
                    ' same basis as IMP1.
                    lmConceptos.Item("CRED").Total = importeCuotaFija - lmConceptosAnual.Item("CRED").AcumuladoMensual

                End If

                ' Spreads both remainders evenly, captured ones included. Example: 900 - 300
                ' accumulated = 600 over 3 periods gives 200 this period.
                lmConceptos.Item("IMP1").Total = lmConceptos.Item("IMP1").Total / DiasPeriodo
                lmConceptos.Item("CRED").Total = lmConceptos.Item("CRED").Total / DiasPeriodo

            Else
                ' SUBS is cleared only on this path. The net below does not read it.
                lmConceptos.Item("IMP1").Total = 0
                lmConceptos.Item("CRED").Total = 0
                lmConceptos.Item("SUBS").Total = 0
            End If


            ' Net is IMP1 minus CRED only.
            importeBaseImpuesto = lmConceptos.Item("IMP1").Total - lmConceptos.Item("CRED").Total


            ' An exactly zero net writes neither 51 nor 51A, so both keep their earlier Totals.
            If importeBaseImpuesto > 0 Then
                lmConceptos.Item("51").Total = importeBaseImpuesto
                lmConceptos.Item("51A").Total = 0
            ElseIf importeBaseImpuesto < 0 Then
                lmConceptos.Item("51").Total = 0
                lmConceptos.Item("51A").Total = importeBaseImpuesto
            End If

            ' When 51 is Capturado, the first nonzero Cap replaces it and 51A is cleared
            ' afterwards.
            If lmConceptos.Item("51").Capturado Then
                If lmConceptos.Item("51").Cap1 <> 0 Then
                    lmConceptos.Item("51").Total = lmConceptos.Item("51").Cap1
                ElseIf lmConceptos.Item("51").Cap2 <> 0 Then
                    lmConceptos.Item("51").Total = lmConceptos.Item("51").Cap2
                ElseIf lmConceptos.Item("51").Cap3 <> 0 Then
                    lmConceptos.Item("51").Total = lmConceptos.Item("51").Cap3
                End If
                lmConceptos.Item("51A").Total = 0
            End If

            ' Runs last, so a captured 51A overrides a captured 51 and clears it.
            If lmConceptos.Item("51A").Capturado Then
                If lmConceptos.Item("51A").Cap1 <> 0 Then
                    lmConceptos.Item("51A").Total = lmConceptos.Item("51A").Cap1
                ElseIf lmConceptos.Item("51A").Cap2 <> 0 Then
                    lmConceptos.Item("51A").Total = lmConceptos.Item("51A").Cap2
                ElseIf lmConceptos.Item("51A").Cap3 <> 0 Then
                    lmConceptos.Item("51A").Total = lmConceptos.Item("51A").Cap3
                End If
                lmConceptos.Item("51").Total = 0
            End If

        Catch ex As Exception
            ' Errors only produce a message with the worker's Clave. Partial writes remain.
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same month projection as d_51_ISPT_Proyecta, applied to PGR1R, IMP1R, CREDR, SUBSR, 51R and
    ''' 51AR instead of the unsuffixed codes.
    ''' </summary>
    Public Overridable Function d_51_R_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lmTrabajador As CLS_TRABAJADORc
            Dim lmConceptos As CLS_COLLECTION_CONCEPTOS
            Dim lmPeriodo As CLS_PERIODO
            Dim lmConceptosAnual As CLS_COLLECTION_CONCEPTOS

            Dim importeConcepto As Double
            Dim objImpuestoSE As CLS_TABLAS_IMPUESTOS
            Dim objImpuestoCS As CLS_TABLAS_IMPUESTOS
            Dim objImpuestoCR As CLS_TABLAS_IMPUESTOS

            Dim importePGR1 As Double
            Dim importeBaseImpuesto As Double

            Dim importeLimiteInferior As Double
            Dim importeCuotaFija As Double
            Dim importeExcedente As Double

            Dim limiteInferior As Double
            Dim cuotaFija As Double
            Dim excedente As Double

            Dim DiasPeriodo As Integer

            lmTrabajador = mTRABAJADOR
            lmConceptos = mCONCEPTOS
            lmPeriodo = mPERIODO
            lmConceptosAnual = mANUALES

            ' Remaining periods including the current one. It is clamped to 1 on the next line
            ' because it is the divisor below.
            DiasPeriodo = lmPeriodo.SecuenciasMes - lmPeriodo.SecuenciaActual + 1
            If DiasPeriodo <= 0 Then DiasPeriodo = 1


            If lmConceptos.Item("PGR1R").Capturado Then

                lmConceptos.Item("PGR1R").Total = lmConceptos.Item("PGR1R").Cap1
                importePGR1 = lmConceptos.Item("PGR1R").Total

            Else

                ' Example: PGR1R 1500 times 2 remaining periods plus 2500 accumulated gives a
                ' monthly base of 5500.
                importePGR1 = lmConceptos.Item("PGR1R").Total * DiasPeriodo + lmConceptosAnual.Item("PGR1R").AcumuladoMensual

            End If

            If lmConceptos.Item("PGR1R").Total > 0 Then


                objImpuestoSE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(importePGR1)
                objImpuestoCS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(importePGR1)
                objImpuestoCR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(importePGR1)

                ' A captured IMP1R uses Cap1 only, and that value is still split across the
                ' remaining periods.
                If lmConceptos.Item("IMP1R").Capturado Then
                    lmConceptos.Item("IMP1R").Total = lmConceptos.Item("IMP1R").Cap1
                Else
                    importeLimiteInferior = objImpuestoSE.LimiteInferior
                    importeCuotaFija = objImpuestoSE.CuotaFija
                    importeExcedente = objImpuestoSE.Excedente / 100

                    importeConcepto = ((importePGR1 - importeLimiteInferior) * importeExcedente) + importeCuotaFija

                    lmConceptos.Item("IMP1R").Total = importeConcepto - lmConceptosAnual.Item("IMP1R").AcumuladoMensual

                End If

                If lmConceptos.Item("CREDR").Capturado Then
                    lmConceptos.Item("CREDR").Total = lmConceptos.Item("CREDR").Cap1
                Else

                    importeCuotaFija = objImpuestoCR.CuotaFija

                    lmConceptos.Item("CREDR").Total = importeCuotaFija - lmConceptosAnual.Item("CREDR").AcumuladoMensual

                End If

                ' Both month remainders are divided by the remaining period count, so each later
                ' period in the month repeats this share if the inputs are unchanged.
                lmConceptos.Item("IMP1R").Total = lmConceptos.Item("IMP1R").Total / DiasPeriodo
                lmConceptos.Item("CREDR").Total = lmConceptos.Item("CREDR").Total / DiasPeriodo

            Else
                lmConceptos.Item("IMP1R").Total = 0
                lmConceptos.Item("CREDR").Total = 0
                ' SUBSR is cleared here but plays no part in the net below.
                lmConceptos.Item("SUBSR").Total = 0
            End If


            ' Net is IMP1R minus CREDR. A zero result leaves 51R and 51AR untouched.
            importeBaseImpuesto = lmConceptos.Item("IMP1R").Total - lmConceptos.Item("CREDR").Total


            If importeBaseImpuesto > 0 Then
                lmConceptos.Item("51R").Total = importeBaseImpuesto
                lmConceptos.Item("51AR").Total = 0
            ElseIf importeBaseImpuesto < 0 Then
                lmConceptos.Item("51R").Total = 0
                lmConceptos.Item("51AR").Total = importeBaseImpuesto
            End If

            ' A captured 51R takes the first nonzero Cap, then 51AR is zeroed.
            If lmConceptos.Item("51R").Capturado Then
                If lmConceptos.Item("51R").Cap1 <> 0 Then
                    lmConceptos.Item("51R").Total = lmConceptos.Item("51R").Cap1
                ElseIf lmConceptos.Item("51R").Cap2 <> 0 Then
                    lmConceptos.Item("51R").Total = lmConceptos.Item("51R").Cap2
                ElseIf lmConceptos.Item("51R").Cap3 <> 0 Then
                    lmConceptos.Item("51R").Total = lmConceptos.Item("51R").Cap3
                End If
                lmConceptos.Item("51AR").Total = 0
            End If

            ' Evaluated after 51R, so 51AR's capture wins when both are flagged.
            If lmConceptos.Item("51AR").Capturado Then
                If lmConceptos.Item("51AR").Cap1 <> 0 Then
                    lmConceptos.Item("51AR").Total = lmConceptos.Item("51AR").Cap1
                ElseIf lmConceptos.Item("51AR").Cap2 <> 0 Then
                    lmConceptos.Item("51AR").Total = lmConceptos.Item("51AR").Cap2
                ElseIf lmConceptos.Item("51AR").Cap3 <> 0 Then
                    lmConceptos.Item("51AR").Total = lmConceptos.Item("51AR").Cap3
                End If
                lmConceptos.Item("51R").Total = 0
            End If

        Catch ex As Exception
            ' Errors are reported with the worker's Clave and otherwise swallowed.
            System.Windows.Forms.MessageBox.Show("d_51_R_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projection variant that builds the monthly base from accumulated PGR1, this period's PGR1,
    ''' and SueldoDiario for the days of the later periods in the month. Outside month end it
    ''' prorates the amount and credit to this period's days. When the credit exceeds the amount
    ''' outside month end, it cancels the negative result by making CRED equal IMP1.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lmTrabajador As CLS_TRABAJADORc
            Dim lmConceptos As CLS_COLLECTION_CONCEPTOS
            Dim lmPeriodo As CLS_PERIODO
            Dim lmConceptosAnual As CLS_COLLECTION_CONCEPTOS

            Dim importeConcepto As Double
            Dim objImpuestoSE As CLS_TABLAS_IMPUESTOS
            Dim objImpuestoCS As CLS_TABLAS_IMPUESTOS
            Dim objImpuestoCR As CLS_TABLAS_IMPUESTOS

            Dim importeLimiteInferior As Double
            Dim importeCuotaFija As Double
            Dim importeExcedente As Double

            Dim limiteInferior As Double
            Dim cuotaFija As Double
            Dim excedente As Double

            Dim importePGR1 As Double
            Dim importeBaseImpuesto As Double
            Dim importeBaseCredito As Double

            Dim DiasPeriodo As Double
            Dim DiasRealesPeriodo As Double
            Dim DiasPeriodoAnual As Double

            Dim DiasPeriodosMes As Double
            Dim DiasProyectados As Integer
            Dim DiasPeriodoEntero As Integer

            lmTrabajador = mTRABAJADOR
            lmConceptos = mCONCEPTOS
            lmPeriodo = mPERIODO
            lmConceptosAnual = mANUALES

            ' Remaining periods in the month including this one, clamped to at least 1.
            DiasPeriodosMes = lmPeriodo.SecuenciasMes - lmPeriodo.SecuenciaActual + 1
            If DiasPeriodosMes <= 0 Then DiasPeriodosMes = 1

            ' Any Categoria other than "SEMANAL" is treated as 15 days per period.
            DiasPeriodoEntero = IIf(lmPeriodo.Categoria = "SEMANAL", 7, 15)
            ' At month end no future days are projected. Otherwise the remaining days minus the
            ' current period's own days leaves only the later periods. Example: weekly, 3
            ' remaining periods gives 21 - 7 = 14.
            DiasPeriodo = IIf(lmPeriodo.IsMesFin, 0, DiasPeriodosMes * DiasPeriodoEntero)

            If DiasPeriodo > 0 Then
                DiasPeriodo -= DiasPeriodoEntero
            End If
            ' Remaining days including this period, such as 21 in that example. It is the
            ' proration divisor outside month end and is never zero there, because DiasPeriodosMes
            ' is at least 1.
            DiasRealesPeriodo = IIf(lmPeriodo.IsMesFin, 0, DiasPeriodosMes * DiasPeriodoEntero)
            ' Days in the whole month's periods, such as 4 * 7 = 28. It is used only for the
            ' month-end 51A proration.
            DiasProyectados = lmPeriodo.SecuenciasMes * DiasPeriodoEntero


            ' This period's days from three day concepts. Despite its name, this value is the
            ' proration numerator.
            DiasPeriodoAnual = lmConceptos.Item("DVIG").Total + lmConceptos.Item("SEPD").Total + lmConceptos.Item("DVAC").Total
            Dim DiasPeriodoAcum As Integer
            ' Month-to-date days including this period. Declared Integer, so the Double sum is
            ' rounded on assignment.
            DiasPeriodoAcum = DiasPeriodoAnual + lmConceptosAnual.Item("DVIG").AcumuladoMensual + lmConceptosAnual.Item("SEPD").AcumuladoMensual + lmConceptosAnual.Item("DVAC").AcumuladoMensual


            ' A captured PGR1 uses Cap1 as the entire base, with no accumulation or salary
            ' projection.
            If lmConceptos.Item("PGR1").Capturado Then

                lmConceptos.Item("PGR1").Total = lmConceptos.Item("PGR1").Cap1
                importePGR1 = lmConceptos.Item("PGR1").Total

            Else

                ' Example: PGR1 3000 plus 6000 accumulated plus SueldoDiario 200 * 14 gives 11800.
                ' At month end DiasPeriodo is 0, so no salary is added.
                importePGR1 = lmConceptos.Item("PGR1").Total + lmConceptosAnual.Item("PGR1").AcumuladoMensual + (lmTrabajador.SueldoDiario * DiasPeriodo)

            End If

            ' Tested on the current Total, which includes any Cap1 override.
            If lmConceptos.Item("PGR1").Total > 0 Then

                objImpuestoSE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(importePGR1)
                objImpuestoCS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(importePGR1)
                objImpuestoCR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(importePGR1)

                If lmConceptos.Item("IMP1").Capturado Then
                    lmConceptos.Item("IMP1").Total = lmConceptos.Item("IMP1").Cap1
                Else
                    importeLimiteInferior = objImpuestoSE.LimiteInferior
                    importeCuotaFija = objImpuestoSE.CuotaFija
                    importeExcedente = objImpuestoSE.Excedente / 100

                    importeConcepto = ((importePGR1 - importeLimiteInferior) * importeExcedente) + importeCuotaFija

                    ' When Categoria matches neither "SEMANAL" nor "QUINCENAL", neither block runs
                    ' and IMP1 keeps whatever Total it held before this call.
                    If lmPeriodo.Categoria = "SEMANAL" Then
                        If lmPeriodo.IsMesFin Then
                            ' With zero days both now and so far this month, IMP1 is forced to
                            ' zero instead of charging the month-end difference.
                            If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                lmConceptos.Item("IMP1").Total = 0
                            Else
                                lmConceptos.Item("IMP1").Total = importeConcepto - lmConceptosAnual.Item("IMP1").AcumuladoMensual
                            End If

                        Else
                            If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                lmConceptos.Item("IMP1").Total = 0
                            Else
                                ' Weekly: the unpaid monthly remainder is prorated by this
                                ' period's days over the remaining days. Example: (1200 - 400) /
                                ' 21 * 7 gives about 266.67.
                                lmConceptos.Item("IMP1").Total = ((importeConcepto - lmConceptosAnual.Item("IMP1").AcumuladoMensual) / DiasRealesPeriodo) * DiasPeriodoAnual
                            End If
                        End If
                    End If
                    If lmPeriodo.Categoria = "QUINCENAL" Then
                        If lmPeriodo.IsMesFin Then
                            If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                lmConceptos.Item("IMP1").Total = 0
                            Else
                                lmConceptos.Item("IMP1").Total = importeConcepto - lmConceptosAnual.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                lmConceptos.Item("IMP1").Total = 0
                            Else
                                ' Fortnightly: the full monthly amount is prorated without
                                ' subtracting the accumulated IMP1. Example: 1200 / 45 * 15 = 400.
                                lmConceptos.Item("IMP1").Total = (importeConcepto / DiasRealesPeriodo) * DiasPeriodoAnual
                            End If
                        End If

                    End If
                End If

                ' A captured CRED takes Cap1 unchanged.
                If lmConceptos.Item("CRED").Capturado Then
                    lmConceptos.Item("CRED").Total = lmConceptos.Item("CRED").Cap1
                Else

                    importeCuotaFija = objImpuestoCR.CuotaFija

                    ' A positive credit follows the same weekly or fortnightly rules as IMP1.
                    ' Other categories leave CRED unchanged.
                    If importeCuotaFija > 0 Then
                        If lmPeriodo.Categoria = "SEMANAL" Then
                            If lmPeriodo.IsMesFin Then
                                If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                    lmConceptos.Item("CRED").Total = 0
                                Else
                                    lmConceptos.Item("CRED").Total = importeCuotaFija - lmConceptosAnual.Item("CRED").AcumuladoMensual
                                End If

                            Else
                                If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                    lmConceptos.Item("CRED").Total = 0
                                Else
                                    lmConceptos.Item("CRED").Total = ((importeCuotaFija - lmConceptosAnual.Item("CRED").AcumuladoMensual) / DiasRealesPeriodo) * DiasPeriodoAnual
                                End If

                            End If
                        End If
                        If lmPeriodo.Categoria = "QUINCENAL" Then
                            If lmPeriodo.IsMesFin Then
                                If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                    lmConceptos.Item("CRED").Total = 0
                                Else
                                    lmConceptos.Item("CRED").Total = importeCuotaFija - lmConceptosAnual.Item("CRED").AcumuladoMensual
                                End If

                            Else
                                If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                    lmConceptos.Item("CRED").Total = 0
                                Else
                                    lmConceptos.Item("CRED").Total = (importeCuotaFija / DiasRealesPeriodo) * DiasPeriodoAnual
                                End If
                            End If
                        End If
                    Else
                        ' With no credit in the bracket row, CRED is zero. Any credit already
                        ' accumulated this month is reversed by negating it, so 120 accumulated
                        ' becomes -120.
                        lmConceptos.Item("CRED").Total = 0
                        If lmConceptosAnual.Item("CRED").AcumuladoMensual > 0 Then
                            lmConceptos.Item("CRED").Total = lmConceptosAnual.Item("CRED").AcumuladoMensual * -1
                        End If
                    End If

                End If

            Else
                lmConceptos.Item("IMP1").Total = 0
                lmConceptos.Item("CRED").Total = 0
            End If


            ' Net is IMP1 minus CRED. A zero net leaves 51 and 51A as they were.
            importeBaseImpuesto = lmConceptos.Item("IMP1").Total - lmConceptos.Item("CRED").Total


            If importeBaseImpuesto > 0 Then
                lmConceptos.Item("51").Total = importeBaseImpuesto
                lmConceptos.Item("51A").Total = 0
            ElseIf importeBaseImpuesto < 0 Then
                lmConceptos.Item("51").Total = 0
                lmConceptos.Item("51A").Total = importeBaseImpuesto
            End If

            ' Ajuste por el SUBS
            If Not lmPeriodo.IsMesFin And Not lmConceptos.Item("51A").Total = 0 Then
                ' Outside month end any nonzero 51A triggers this step. Setting CRED equal to IMP1
                ' makes the period's net exactly zero, consistent with both 51 and 51A being
                ' cleared.
                lmConceptos.Item("51").Total = 0
                lmConceptos.Item("51A").Total = 0
                lmConceptos.Item("CRED").Total = lmConceptos.Item("IMP1").Total

            End If
            ' Only month end can reach this with a negative 51A, because the previous block clears
            ' it in other periods.
            If lmPeriodo.IsMesFin And lmConceptos.Item("51A").Total < 0 Then

                ' Prorates by month-to-date days over the month's projected days. Example: -200 /
                ' 28 * (14 + 0 + 7) = -150.
                lmConceptos.Item("51A").Total = lmConceptos.Item("51A").Total / DiasProyectados * (lmConceptosAnual.Item("DVIG").AcumuladoMensual + lmConceptosAnual.Item("SEPD").AcumuladoMensual + DiasPeriodoAnual)
            End If

            ' A captured 51 replaces the computed value with the first nonzero Cap and clears 51A.
            If lmConceptos.Item("51").Capturado Then
                If lmConceptos.Item("51").Cap1 <> 0 Then
                    lmConceptos.Item("51").Total = lmConceptos.Item("51").Cap1
                ElseIf lmConceptos.Item("51").Cap2 <> 0 Then
                    lmConceptos.Item("51").Total = lmConceptos.Item("51").Cap2
                ElseIf lmConceptos.Item("51").Cap3 <> 0 Then
                    lmConceptos.Item("51").Total = lmConceptos.Item("51").Cap3
                End If
                lmConceptos.Item("51A").Total = 0
            End If

            ' Applied last, so a captured 51A beats a captured 51 and zeroes it.
            If lmConceptos.Item("51A").Capturado Then
                If lmConceptos.Item("51A").Cap1 <> 0 Then
                    lmConceptos.Item("51A").Total = lmConceptos.Item("51A").Cap1
                ElseIf lmConceptos.Item("51A").Cap2 <> 0 Then
                    lmConceptos.Item("51A").Total = lmConceptos.Item("51A").Cap2
                ElseIf lmConceptos.Item("51A").Cap3 <> 0 Then
                    lmConceptos.Item("51A").Total = lmConceptos.Item("51A").Cap3
                End If
                lmConceptos.Item("51").Total = 0
            End If

        Catch ex As Exception
            ' The message does not include the worker's Clave. Totals already written remain.
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_ProyectaSUBSMen : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same calculation as d_51_ISPT_ProyectaSUBSMen on the R-suffixed concepts: PGR1R, IMP1R,
    ''' CREDR, 51R, 51AR and the DVIGR, SEPDR and DVACR day counts.
    ''' </summary>
    Public Overridable Function d_51_R_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lmTrabajador As CLS_TRABAJADORc
            Dim lmConceptos As CLS_COLLECTION_CONCEPTOS
            Dim lmPeriodo As CLS_PERIODO
            Dim lmConceptosAnual As CLS_COLLECTION_CONCEPTOS

            Dim importeConcepto As Double
            Dim objImpuestoSE As CLS_TABLAS_IMPUESTOS
            Dim objImpuestoCS As CLS_TABLAS_IMPUESTOS
            Dim objImpuestoCR As CLS_TABLAS_IMPUESTOS

            Dim importeLimiteInferior As Double
            Dim importeCuotaFija As Double
            Dim importeExcedente As Double

            Dim limiteInferior As Double
            Dim cuotaFija As Double
            Dim excedente As Double

            Dim importePGR1 As Double
            Dim importeBaseImpuesto As Double
            Dim importeBaseCredito As Double

            Dim DiasPeriodo As Double
            Dim DiasRealesPeriodo As Double
            Dim DiasPeriodoAnual As Double

            Dim DiasPeriodosMes As Double
            Dim DiasProyectados As Integer
            Dim DiasPeriodoEntero As Integer

            lmTrabajador = mTRABAJADOR
            lmConceptos = mCONCEPTOS
            lmPeriodo = mPERIODO
            lmConceptosAnual = mANUALES

            DiasPeriodosMes = lmPeriodo.SecuenciasMes - lmPeriodo.SecuenciaActual + 1
            If DiasPeriodosMes <= 0 Then DiasPeriodosMes = 1

            DiasPeriodoEntero = IIf(lmPeriodo.Categoria = "SEMANAL", 7, 15)
            ' Zero at month end. Otherwise the days of the periods after this one. Example:
            ' fortnightly with 2 remaining gives 30 - 15 = 15.
            DiasPeriodo = IIf(lmPeriodo.IsMesFin, 0, DiasPeriodosMes * DiasPeriodoEntero)

            If DiasPeriodo > 0 Then
                DiasPeriodo -= DiasPeriodoEntero
            End If
            DiasRealesPeriodo = IIf(lmPeriodo.IsMesFin, 0, DiasPeriodosMes * DiasPeriodoEntero)
            DiasProyectados = lmPeriodo.SecuenciasMes * DiasPeriodoEntero


            DiasPeriodoAnual = lmConceptos.Item("DVIGR").Total + lmConceptos.Item("SEPDR").Total + lmConceptos.Item("DVACR").Total
            Dim DiasPeriodoAcum As Integer
            ' Month-to-date day total, rounded to an Integer on assignment.
            DiasPeriodoAcum = DiasPeriodoAnual + lmConceptosAnual.Item("DVIGR").AcumuladoMensual + lmConceptosAnual.Item("SEPDR").AcumuladoMensual + lmConceptosAnual.Item("DVACR").AcumuladoMensual


            If lmConceptos.Item("PGR1R").Capturado Then

                lmConceptos.Item("PGR1R").Total = lmConceptos.Item("PGR1R").Cap1
                importePGR1 = lmConceptos.Item("PGR1R").Total

            Else

                ' Example: PGR1R 4000 plus 4000 accumulated plus SueldoDiario 250 * 15 gives
                ' 11750.
                importePGR1 = lmConceptos.Item("PGR1R").Total + lmConceptosAnual.Item("PGR1R").AcumuladoMensual + (lmTrabajador.SueldoDiario * DiasPeriodo)

            End If

            If lmConceptos.Item("PGR1R").Total > 0 Then

                objImpuestoSE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(importePGR1)
                objImpuestoCS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(importePGR1)
                objImpuestoCR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(importePGR1)

                If lmConceptos.Item("IMP1R").Capturado Then
                    lmConceptos.Item("IMP1R").Total = lmConceptos.Item("IMP1R").Cap1
                Else
                    importeLimiteInferior = objImpuestoSE.LimiteInferior
                    importeCuotaFija = objImpuestoSE.CuotaFija
                    importeExcedente = objImpuestoSE.Excedente / 100

                    importeConcepto = ((importePGR1 - importeLimiteInferior) * importeExcedente) + importeCuotaFija

                    If lmPeriodo.Categoria = "SEMANAL" Then
                        If lmPeriodo.IsMesFin Then
                            ' No days now and none so far this month forces IMP1R to zero.
                            If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                lmConceptos.Item("IMP1R").Total = 0
                            Else
                                lmConceptos.Item("IMP1R").Total = importeConcepto - lmConceptosAnual.Item("IMP1R").AcumuladoMensual
                            End If

                        Else
                            If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                lmConceptos.Item("IMP1R").Total = 0
                            Else
                                ' Weekly proration subtracts the accumulated IMP1R before scaling
                                ' by this period's days over the remaining days.
                                lmConceptos.Item("IMP1R").Total = ((importeConcepto - lmConceptosAnual.Item("IMP1R").AcumuladoMensual) / DiasRealesPeriodo) * DiasPeriodoAnual
                            End If


                        End If
                    End If
                    If lmPeriodo.Categoria = "QUINCENAL" Then
                        If lmPeriodo.IsMesFin Then
                            If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                lmConceptos.Item("IMP1R").Total = 0
                            Else
                                lmConceptos.Item("IMP1R").Total = importeConcepto - lmConceptosAnual.Item("IMP1R").AcumuladoMensual
                            End If
                        Else
                            If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                lmConceptos.Item("IMP1R").Total = 0
                            Else
                                ' Fortnightly proration scales the full monthly amount without
                                ' subtracting the accumulated IMP1R. Example: 1500 / 30 * 15 =
                                ' 750.
                                lmConceptos.Item("IMP1R").Total = (importeConcepto / DiasRealesPeriodo) * DiasPeriodoAnual
                            End If
                        End If




                    End If

                End If

                If lmConceptos.Item("CREDR").Capturado Then
                    lmConceptos.Item("CREDR").Total = lmConceptos.Item("CREDR").Cap1
                Else

                    importeCuotaFija = objImpuestoCR.CuotaFija

                    ' The credit is prorated only when the bracket row has a positive CuotaFija,
                    ' and only for the two named categories.
                    If importeCuotaFija > 0 Then
                        If lmPeriodo.Categoria = "SEMANAL" Then
                            If lmPeriodo.IsMesFin Then
                                If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                    lmConceptos.Item("CREDR").Total = 0
                                Else
                                    lmConceptos.Item("CREDR").Total = importeCuotaFija - lmConceptosAnual.Item("CREDR").AcumuladoMensual
                                End If

                            Else
                                If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                    lmConceptos.Item("CREDR").Total = 0
                                Else
                                    lmConceptos.Item("CREDR").Total = ((importeCuotaFija - lmConceptosAnual.Item("CREDR").AcumuladoMensual) / DiasRealesPeriodo) * DiasPeriodoAnual
                                End If

                            End If
                        End If
                        If lmPeriodo.Categoria = "QUINCENAL" Then
                            If lmPeriodo.IsMesFin Then
                                If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                    lmConceptos.Item("CREDR").Total = 0
                                Else
                                    lmConceptos.Item("CREDR").Total = importeCuotaFija - lmConceptosAnual.Item("CREDR").AcumuladoMensual
                                End If

                            Else
                                If (DiasPeriodoAcum + DiasPeriodoAnual) = 0 Then
                                    lmConceptos.Item("CREDR").Total = 0
                                Else
                                    lmConceptos.Item("CREDR").Total = (importeCuotaFija / DiasRealesPeriodo) * DiasPeriodoAnual
                                End If
                            End If

                        End If
                    Else

                        ' No credit this month: CREDR is zero, or the negation of any positive
                        ' accumulated CREDR so that it is reversed.
                        lmConceptos.Item("CREDR").Total = 0
                        If lmConceptosAnual.Item("CREDR").AcumuladoMensual > 0 Then
                            lmConceptos.Item("CREDR").Total = lmConceptosAnual.Item("CREDR").AcumuladoMensual * -1
                        End If


                    End If

                End If

            Else
                lmConceptos.Item("IMP1R").Total = 0
                lmConceptos.Item("CREDR").Total = 0
            End If


            importeBaseImpuesto = lmConceptos.Item("IMP1R").Total - lmConceptos.Item("CREDR").Total


            If importeBaseImpuesto > 0 Then
                lmConceptos.Item("51R").Total = importeBaseImpuesto
                lmConceptos.Item("51AR").Total = 0
            ElseIf importeBaseImpuesto < 0 Then
                lmConceptos.Item("51R").Total = 0
                lmConceptos.Item("51AR").Total = importeBaseImpuesto
            End If

            ' Ajuste por el SUBS
            If Not lmPeriodo.IsMesFin And Not lmConceptos.Item("51AR").Total = 0 Then
                ' Outside month end a nonzero 51AR clears both results and sets CREDR equal to
                ' IMP1R, so this period nets to zero.
                lmConceptos.Item("51R").Total = 0
                lmConceptos.Item("51AR").Total = 0
                lmConceptos.Item("CREDR").Total = lmConceptos.Item("IMP1R").Total

            End If
            If lmPeriodo.IsMesFin And lmConceptos.Item("51AR").Total < 0 Then

                ' Month-end negative 51AR is prorated by accumulated DVIGR and SEPDR plus this
                ' period's days over DiasProyectados.
                lmConceptos.Item("51AR").Total = lmConceptos.Item("51AR").Total / DiasProyectados * (lmConceptosAnual.Item("DVIGR").AcumuladoMensual + lmConceptosAnual.Item("SEPDR").AcumuladoMensual + DiasPeriodoAnual)
            End If

            If lmConceptos.Item("51R").Capturado Then
                If lmConceptos.Item("51R").Cap1 <> 0 Then
                    lmConceptos.Item("51R").Total = lmConceptos.Item("51R").Cap1
                ElseIf lmConceptos.Item("51R").Cap2 <> 0 Then
                    lmConceptos.Item("51R").Total = lmConceptos.Item("51R").Cap2
                ElseIf lmConceptos.Item("51R").Cap3 <> 0 Then
                    lmConceptos.Item("51R").Total = lmConceptos.Item("51R").Cap3
                End If
                lmConceptos.Item("51AR").Total = 0
            End If

            ' Runs after the 51R override, so a captured 51AR takes precedence and clears 51R.
            If lmConceptos.Item("51AR").Capturado Then
                If lmConceptos.Item("51AR").Cap1 <> 0 Then
                    lmConceptos.Item("51AR").Total = lmConceptos.Item("51AR").Cap1
                ElseIf lmConceptos.Item("51AR").Cap2 <> 0 Then
                    lmConceptos.Item("51AR").Total = lmConceptos.Item("51AR").Cap2
                ElseIf lmConceptos.Item("51AR").Cap3 <> 0 Then
                    lmConceptos.Item("51AR").Total = lmConceptos.Item("51AR").Cap3
                End If
                lmConceptos.Item("51R").Total = 0
            End If

        Catch ex As Exception
            ' Failures are only reported in a message box, without the worker's Clave.
            System.Windows.Forms.MessageBox.Show("d_51_R_ISPT_ProyectaSUBSMen : " & ex.Message)
        End Try
    End Function

#End Region

End Class
