' Computes payroll concept totals for one worker and period: a few income and adjustment items,
' then the withholding tax that follows from them. The p_ methods fold captured amounts into the
' taxable base PGR1 (or into NOGR). The d_51 methods read that base, look up tax brackets and
' split the net result between concept 51 (a positive net) and 51A (a negative net). Each p_
' method needs to run before whichever d_51 method reads PGR1, or its amount is left out of that
' tax. Every method writes straight into the concept collections it receives. Errors are shown in
' a message box, not rethrown.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.Module1
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.Calculos

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO


#Region "LIQUIDACION INTERESES DE CAJA Y AJUSTE A SUELDOS NETOS"

    ''' <summary>
    ''' Sets concept 49Z from its captured amount and adds it to the taxable base PGR1, treating it
    ''' as fully taxable.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' Cap1 replaces the total only when the concept is flagged as captured; otherwise
                ' the Total already held by 49Z is used as it is.
                If .Item("49Z").Capturado = True Then .Item("49Z").Total = .Item("49Z").Cap1
                ' PGR1 is accumulated rather than assigned, so its value depends on every earlier
                ' p_ method that has already added to it in this run.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("49Z").Total
                .Item("49Z").Exento = 0
                ' With Exento fixed at zero, Gravado always equals Total.
                .Item("49Z").Gravado = .Item("49Z").Total - .Item("49Z").Exento
            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, so PGR1 may already hold the 49Z
            ' amount even if a later step failed.
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 50 from the first nonzero capture field, adds it to PGR1 and marks all of it
    ''' taxable; unlike its neighbours it takes no extra collections and ignores the Capturado flag.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Cap1, Cap2 and Cap3 are tried in that order and the first nonzero one wins; for
                ' example Cap1 = 0 and Cap2 = 250 gives 250. If all three are zero, Total keeps
                ' whatever value it already had.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' Negative captures are allowed by the nonzero test, so a negative adjustment
                ' lowers PGR1.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 49Z for concept 50B: captured Cap1 becomes the total, which is added to PGR1
    ''' as fully taxable.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("50B").Capturado = True Then .Item("50B").Total = .Item("50B").Cap1
                ' Runs after p_50_AJUSTE_SUELDOS_NETOS_ only if the caller orders it so; the sum
                ' into PGR1 is order-independent, but every p_ method must finish before the tax
                ' methods read PGR1.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("50B").Total
                .Item("50B").Exento = 0
                .Item("50B").Gravado = .Item("50B").Total - .Item("50B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 56B from its capture and records it under NOGR instead of the taxable base,
    ''' with both Exento and Gravado left at zero.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("56B").Capturado = True Then .Item("56B").Total = .Item("56B").Cap1
                ' NOGR is overwritten, not added to, so any earlier amount placed in NOGR during
                ' this run is replaced by the 56B total.
                .Item("NOGR").Total = .Item("56B").Total
                .Item("56B").Exento = 0
                ' Gravado is zero, so this amount never enters PGR1 and does not affect the d_51
                ' tax calculations.
                .Item("56B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function
''' <summary>
''' Computes the extra tax on the taxable part of concepts 31 and 31A when their Reglamento is 86,
''' using a marginal-rate method: tax on a month's salary is compared with tax on salary plus a
''' monthly share of the amount, and the resulting rate is applied to the whole amount. The sum goes
''' to 51B.
''' </summary>
Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mImpuestos1 As New CLS_IMPUESTOS ' Aguinaldo, Vacaciones, Proporcional
        Dim mImpuestos2 As New CLS_IMPUESTOS ' Pago2
        Dim mImpuestosA As New CLS_IMPUESTOS ' Pago2
        Dim mIsptGravable As Double
        Dim TotPagoIsptA As Double
        Dim TotPagoIspt1 As Double
        Dim GravableD As Double
        Dim TipoTablaIspt As Integer
        Dim pagoInd1 As Double
        Dim pagoInd2 As Double
        Dim SumaDiasSemanales As Double
        Dim GravableF As Double
        Dim Suma As Double
        Dim Dias As Integer
        Dim bonoIsptP As Double
        Dim pagoProd31 As Double
        Dim SueldoRegDiarioT As Double
        Dim DatInd As Double
        Dim SumaGravableF As Double
        Dim GravableA As Double
        Dim TotImpuestos As Double
        Dim DiasFIVH As Integer
        Dim SueldoRegMensualT As Double
        Dim bonoIsptP31 As Double
        Dim GravableSinF As Double
        Dim Gravable As Double

        Try
            With mCONCEPTOS

                ' The month length comes from the period's start date, so a period starting in
                ' February uses 28 or 29 days and one in March uses 31.
                Dias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoRegMensualT = mTRABAJADOR.SueldoDiario * Dias

                ' mImpuestos1 on the next line is computed once on the plain monthly salary and
                ' serves as the baseline for both the 31 and 31A blocks; only mImpuestos2 is
                ' recalculated per block.
                TotPagoIspt1 = 0 : pagoProd31 = 0 : bonoIsptP31 = 0 : DiasFIVH = 0 : GravableSinF = 0
                SumaGravableF = 0 : GravableF = 0 : TotImpuestos = 0 : SumaDiasSemanales = 0
                pagoInd1 = 0 : pagoInd2 = 0 : GravableA = 0 : GravableD = 0 : TotPagoIsptA = 0

                ' ************************************* PAGO 1 (MENSUAL)
                mImpuestos1.CalculoReglamento113_(SueldoRegMensualT)
                ' When Reglamento is anything other than 86, this block adds nothing; TotPagoIspt1
                ' starts at zero so 51B ends at zero if neither concept qualifies.
                If .Item("31").Reglamento = 86 Then ' GRAVA EL RECIBO DEL MES
                    ' Only the non-exempt part of 31 is used: the EX31 total is subtracted first.
                    ' Concept 31A below has no such subtraction.
                    Gravable = .Item("31").Total - .Item("EX31").Total
                    ' Spreads the amount over 365 days and scales it by 30.4; for example Gravable
                    ' = 3650 gives 10 × 30.4 = 304.
                    GravableD = (Gravable / 365) * 30.4
                    GravableF = (SueldoRegMensualT + GravableD)
                    mImpuestos2.CalculoReglamento113_(GravableF)
                    ' bonoIsptP is the extra tax caused by adding GravableD to the monthly salary.
                    ' Example: SueldoDiario 200 over a 30-day month gives 6000; if ISPT on 6304
                    ' exceeds ISPT on 6000 by 60, bonoIsptP is 60.
                    bonoIsptP = mImpuestos2.ISPT - mImpuestos1.ISPT
                    ' The zero test avoids dividing by zero when the taxable amount is zero; in
                    ' that case nothing is added.
                    If GravableD <> 0 Then
                        ' Aplica para todos los reglamentos, independientemente del reglamento 85 o 86. 2015.01.30
                        pagoInd1 = bonoIsptP / GravableD
                        ' The rate per unit of GravableD is applied to the full Gravable amount:
                        ' 60 / 304 ≈ 0.19737, times 3650 ≈ 720.39 of tax for this block.
                        TotPagoIspt1 = TotPagoIspt1 + (Gravable * pagoInd1)
                    Else
                        TotPagoIspt1 = TotPagoIspt1 + 0
                    End If
                Else

                    TotPagoIspt1 = TotPagoIspt1 + 0
                End If

                ' ************************************* PAGO 1 (MENSUAL) A 
                If .Item("31A").Reglamento = 86 Then ' GRAVA EL RECIBO DEL MES
                    ' The whole 31A total is treated as taxable, with no exempt concept
                    ' subtracted.
                    Gravable = .Item("31A").Total
                    GravableD = (Gravable / 365) * 30.4
                    GravableF = (SueldoRegMensualT + GravableD)
                    ' mImpuestos2 is reused, so its ISPT now reflects this block's GravableF and
                    ' the 31 block's value is no longer available.
                    mImpuestos2.CalculoReglamento113_(GravableF)
                    bonoIsptP = mImpuestos2.ISPT - mImpuestos1.ISPT
                    If GravableD <> 0 Then
                        pagoInd1 = bonoIsptP / GravableD
                        TotPagoIspt1 = TotPagoIspt1 + (Gravable * pagoInd1)
                    Else
                        TotPagoIspt1 = TotPagoIspt1 + 0
                    End If
                Else
                    TotPagoIspt1 = TotPagoIspt1 + 0
                End If
                ' 51B is assigned, not added to, so each call replaces its previous value with the
                ' combined 31 and 31A result.
                .Item("51B").Total = TotPagoIspt1

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes tax directly from the table named in the period's Tabla_Ispt, with no projection or
    ''' month-to-date accumulation: tax and subsidy on PGR1 go to IMP1 and CRED, and their
    ''' difference is split into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Pago1 As Double
        Dim IsptNeto As Double
        Dim ImpuestoGrabado As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Pago1 = .Item("PGR1").Total
                        ImpuestoGrabado = 0
                        IsptNeto = 0
                        ' With a zero or negative base neither table is consulted and IMP1 and
                        ' CRED are both set to zero.
                        If Pago1 > 0 Then
                            '08MARZO2018*****************
                            ImpuestoGrabado = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, Pago1)
                            IsptNeto = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, Pago1)
                            '08MARZO2018*****************
                        End If
                        ' IMP1 and CRED are written before being read back, so the difference
                        ' below is taken from the stored totals.
                        .Item("IMP1").Total = ImpuestoGrabado
                        .Item("CRED").Total = IsptNeto
                        ' Totalx is the net tax: tax minus subsidy. A positive net goes to 51, a
                        ' negative net goes to 51A and keeps its negative sign.
                        Dim Totalx = .Item("IMP1").Total - .Item("CRED").Total
                        ' When Totalx is exactly zero neither branch runs, so 51 and 51A keep
                        ' whatever values they held before this call.
                        If Totalx > 0 Then
                            .Item("51").Total = Totalx
                            .Item("51A").Total = 0
                        ElseIf Totalx < 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = Totalx
                        End If

                        ' A captured 51 clears 51A and takes the first nonzero of Cap1, Cap2,
                        ' Cap3; if all are zero, 51 keeps the table result.
                        If .Item("51").Capturado = True Then
                            .Item("51A").Total = 0
                            If .Item("51").Cap1 <> 0 Then
                                .Item("51").Total = .Item("51").Cap1
                            ElseIf .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            ElseIf .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                        End If
                        ' This check runs after the 51 check, so if both concepts are flagged as
                        ' captured, 51A wins and 51 ends at zero.
                        If .Item("51A").Capturado = True Then
                            .Item("51").Total = 0
                            If .Item("51A").Cap1 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap1
                            ElseIf .Item("51A").Cap2 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap2
                            ElseIf .Item("51A").Cap3 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap3
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Calcula el ISPT Tabla
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Pago1 As Double
        Dim IsptNeto As Double
        Dim IsptNeto2 As Double
        Dim ImpuestoGrabado As Double
        Dim ImpuestoTotal As Double
        Dim ImpuestoMensualCapturado As Double
        Dim IsptNeto1 As Double
        Dim NumDias As Integer
        Dim NumDiasMes As Integer
        Dim SUMADIASIMSS As Double
        Dim SUMADIASANTERIORES As Double
        Dim VerificaDias As Double
        Dim FactorMes As Double
        Dim TablaDeImpuesto As DataTable
        Dim TablaImpuestos113 As CLS_TABLAS_IMPUESTOS
        Dim TablaImpuestos114 As CLS_TABLAS_IMPUESTOS
        Dim TablaImpuestos115 As CLS_TABLAS_IMPUESTOS
        Dim Lim_inf As Double
        Dim Ex_Inferior As Double
        Dim Cuota_Fija As Double
        Dim Imp_Marg As Double
        Dim PctSubsidio As Double
        Dim TOTALPERCEPCONES As Double
        Dim Isptmes As Double
        Dim SubSidiomes As Double
        Dim csec As Integer
        Dim IsptQsmes As Double
        Dim Isptqsmesx As Double
        Dim ImpuestoMensual As Double
        Dim ImpuestoSemanal As Double
        Dim ImpuestoMensualCapturadoAnt As Double
        Dim ImpuestoTotalAnt As Double


        ' Computes the month's tax for the current period. It builds a monthly base (month-to-date
        ' actual amounts, or the period pay scaled to FactorMes days), applies the bracket
        ' formula, and then turns the monthly figure back into this period's share by subtracting
        ' amounts already charged this month or by prorating by days. The same is done for the
        ' credit in CRED before the net is split into 51 or 51A.
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            '****NumDias es el numero de dias que debe de proyectar******
                            FactorMes = gPARAMS02.DiasProyecta
                            ' NumDias is taken from the period and raised by one for weekly
                            ' periods, but no later step here reads it.
                            NumDias = mPERIODO.Dias
                            '****VerificaDias >>>> cantidad de dias que toma a su cargo el patron******
                            NumDiasMes = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7 * mPERIODO.SecuenciasMes, 15 * mPERIODO.SecuenciasMes)
                            ' NumDiasMes, set just above, is the month's day count by period type:
                            ' 7 per sequence when Categoria starts with "S", otherwise 15; for
                            ' example 4 weekly sequences give 28 and 2 half-monthly ones give 30.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                NumDias = NumDias + 1
                            End If
                            ' Days counted for this period: the sum of the day concepts less
                            ' absences (DAUS) and disability days (DINCAP). SUMADIASANTERIORES
                            ' below does the same with the month-to-date accumulations.
                            SUMADIASIMSS = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("DIASX").Total

                            SUMADIASIMSS = SUMADIASIMSS - .Item("DAUS").Total
                            SUMADIASIMSS = SUMADIASIMSS - .Item("DINCAP").Total

                            SUMADIASANTERIORES = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DFXV").AcumuladoMensual + mANUALES.Item("DIASX").AcumuladoMensual
                            SUMADIASANTERIORES = SUMADIASANTERIORES - mANUALES.Item("DAUS").AcumuladoMensual
                            SUMADIASANTERIORES = SUMADIASANTERIORES - mANUALES.Item("DINCAP").AcumuladoMensual

                            VerificaDias = SUMADIASIMSS + SUMADIASANTERIORES

                            If VerificaDias > NumDiasMes Then VerificaDias = NumDiasMes


                            ' All five concepts are reset first, so a zero net or a skipped
                            ' calculation leaves them at zero rather than at stale values.
                            .Item("IMP1").Total = 0
                            .Item("SUBS").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                            ' Tax is calculated only when there is a positive base and at least
                            ' one counted day this period; otherwise the Else branch zeroes the
                            ' results.
                            If .Item("PGR1").Total > 0 And SUMADIASIMSS > 0 Then 'DATO PARA CALCULAR ISPT ND NN
                                ' At month end the base is the real month total: month-to-date
                                ' PGR1 plus this period's PGR1.
                                If mPERIODO.IsMesFin Then
                                    Pago1 = IIf(SUMADIASIMSS > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                                Else
                                    ' If this period pushes the month's counted days past
                                    ' NumDiasMes, the real month total is used, as at month end.
                                    If SUMADIASIMSS + SUMADIASANTERIORES > NumDiasMes Then
                                        Pago1 = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                                    Else
                                        ' Otherwise this period's pay is scaled to a month: PGR1
                                        ' per counted day times FactorMes. Example: 1400 over 7
                                        ' days with FactorMes 30.4 gives 200 × 30.4 = 6080.
                                        Pago1 = IIf(SUMADIASIMSS > 0, .Item("PGR1").Total / SUMADIASIMSS * FactorMes, 0)
                                    End If
                                End If
                                ' A nonzero capture on PGR1 replaces both the stored total and the
                                ' base, skipping the accumulation or scaling above; the first
                                ' nonzero of Cap1, Cap2, Cap3 is used.
                                If .Item("PGR1").Cap1 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    Pago1 = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap2 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap2
                                    Pago1 = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap3 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap3
                                    Pago1 = .Item("PGR1").Total
                                End If

                                ' Brackets are looked up on the final base. The 113 bracket drives
                                ' the tax and the 115 bracket supplies the credit; the 114 lookup
                                ' is not read afterwards.
                                TablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Pago1)
                                TablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Pago1)
                                TablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Pago1)
                                Lim_inf = TablaImpuestos113.LimiteInferior
                                Cuota_Fija = TablaImpuestos113.CuotaFija
                                PctSubsidio = TablaImpuestos113.Excedente / 100
                                ' Bracket formula: excess over the lower limit times the marginal
                                ' percentage, plus the fixed fee. Example: base 6080, lower limit
                                ' 5000, 10 percent and fee 300 give 1080 × 0.10 + 300 = 408.
                                ImpuestoMensual = (Pago1 - Lim_inf) * PctSubsidio + Cuota_Fija
                                ImpuestoTotal = ImpuestoMensual

                                ' The monthly tax becomes this period's tax under the same
                                ' conditions used for the base, so the two steps stay consistent.
                                If mPERIODO.IsMesFin Then
                                    ImpuestoMensual = ImpuestoMensual - mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    If SUMADIASIMSS + SUMADIASANTERIORES > NumDiasMes Then
                                        ImpuestoMensual = ImpuestoMensual - mANUALES.Item("IMP1").AcumuladoMensual
                                    Else
                                        ' In the scaled case the tax is brought back to this
                                        ' period's days: 408 / 30.4 × 7 ≈ 93.95.
                                        ImpuestoMensual = ImpuestoMensual / FactorMes * SUMADIASIMSS
                                    End If
                                End If

                                .Item("IMP1").Total = ImpuestoMensual
                                ' A captured IMP1 takes Cap1 even when Cap1 is zero, unlike the
                                ' nonzero chain used for PGR1 and 51.
                                If .Item("IMP1").Capturado = True Then .Item("IMP1").Total = .Item("IMP1").Cap1
                                .Item("SUBS").Total = 0
                                ' The credit is the fixed amount from the 115 bracket on the same
                                ' base, and it is reduced or prorated exactly like the tax.
                                Cuota_Fija = TablaImpuestos115.CuotaFija
                                ImpuestoTotalAnt = Cuota_Fija

                                ' At month end, or when the month's days are exceeded, the credit
                                ' already granted this month is subtracted, so the month's total
                                ' credit matches the table amount.
                                If mPERIODO.IsMesFin Then
                                    Cuota_Fija = Cuota_Fija - mANUALES.Item("CRED").AcumuladoMensual
                                Else
                                    If SUMADIASIMSS + SUMADIASANTERIORES > NumDiasMes Then
                                        Cuota_Fija = Cuota_Fija - mANUALES.Item("CRED").AcumuladoMensual
                                    Else
                                        Cuota_Fija = Cuota_Fija / FactorMes * SUMADIASIMSS
                                    End If
                                End If

                                .Item("CRED").Total = Cuota_Fija
                                If .Item("CRED").Capturado = True Then .Item("CRED").Total = .Item("CRED").Cap1
                            Else
                                .Item("IMP1").Total = 0
                                .Item("SUBS").Total = 0
                                .Item("CRED").Total = 0
                            End If
                            ' Net tax is tax minus credit; a positive net goes to 51, a negative
                            ' net to 51A with its sign kept, and zero leaves both at the zero set
                            ' above.
                            IsptNeto = .Item("IMP1").Total - .Item("CRED").Total
                            If IsptNeto > 0 Then
                                .Item("51").Total = IsptNeto
                                .Item("51A").Total = 0
                            ElseIf IsptNeto < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = IsptNeto
                            End If
                            ' A captured 51 zeroes 51A and takes the first nonzero capture field.
                            If .Item("51").Capturado = True Then
                                .Item("51A").Total = 0
                                If .Item("51").Cap1 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf .Item("51").Cap2 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf .Item("51").Cap3 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If
                            End If
                            ' Checked after 51, so when both are captured 51A takes precedence and
                            ' 51 ends at zero.
                            If .Item("51A").Capturado = True Then
                                .Item("51").Total = 0
                                If .Item("51A").Cap1 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap1
                                ElseIf .Item("51A").Cap2 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap2
                                ElseIf .Item("51A").Cap3 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap3
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proyecciones 
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Pago1 As Double
        Dim IsptNeto As Double
        Dim ImpuestoMensual As Double
        Dim ImpuestoSemanal As Double
        Dim ImpuestoMensualCapturado As Double
        Dim ImpuestoMensualCapturadoAnt As Double
        Dim ImpuestoTotalAnt As Double
        Dim IsptNetoProy As Double
        Dim SecuenciasRestantes As Integer
        Dim DiasSubsidioPattyn As Integer
        Dim DiasPagadosImp1 As Integer
        Dim DiasImssPorPagar As Integer
        Dim DiasSumaPagados31 As Integer
        Dim DiasImssAcumulados As Integer
        Dim TablaImpuestos113 As CLS_TABLAS_IMPUESTOS
        Dim TablaImpuestos114 As CLS_TABLAS_IMPUESTOS
        Dim TablaImpuestos115 As CLS_TABLAS_IMPUESTOS
        Dim Lim_inf As Double
        Dim Cuota_Fija As Double
        Dim PctSubsidio As Double
        Dim SecuenciasFaltantes As Integer
        Dim ImpuestoPagado As Double

        ' Projects the month's tax for the current period. The base is the month's actual pay so
        ' far plus this period plus the daily salary for the days still to be paid this month. The
        ' month's tax and credit are computed on that base, amounts already charged this month are
        ' subtracted, and at month end the net is prorated by days actually paid.
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            ' Sequences left in the month, counting the current one: with 4
                            ' sequences and the 2nd current, 4 − 2 + 1 = 3.
                            SecuenciasRestantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                            ' Paid days here are DVIG, SEPD and DVAC only; absences are subtracted
                            ' later, only in the prorating steps.
                            DiasImssPorPagar = (.Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total)
                            DiasSumaPagados31 = DiasImssPorPagar + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                            ' The floor of one keeps the projection from going negative when the
                            ' current sequence is past the month's count.
                            If SecuenciasRestantes <= 0 Then SecuenciasRestantes = 1

                            '08AGO/2018
                            Select Case mPERIODO.TipoNomina.ToString().Trim()
                                ' For payroll type "6" the current period's paid days are used as
                                ' the days per remaining sequence instead of a fixed 7 or 15.
                                Case "6"
                                    DiasPagadosImp1 = DiasImssPorPagar

                                Case Else
                                    ' Categoria must equal "SEMANAL" exactly to get 7; any other
                                    ' value, including other weekly spellings, gets 15.
                                    DiasPagadosImp1 = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                            End Select

                            ' Days still to project after this period: zero at month end,
                            ' otherwise the remaining sequences minus the current one. Example: 3
                            ' sequences × 7 = 21, minus 7 gives 14.
                            DiasImssAcumulados = IIf(mPERIODO.IsMesFin, 0, SecuenciasRestantes * DiasPagadosImp1)
                            If DiasImssAcumulados > 0 Then DiasImssAcumulados = DiasImssAcumulados - DiasPagadosImp1
                            ' DiasSubsidioPattyn is the full month's day count for the period
                            ' type, used as the divisor when prorating at month end; for example 4
                            ' × 7 = 28.
                            DiasSubsidioPattyn = mPERIODO.SecuenciasMes * IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)

                            ' A captured PGR1 replaces the whole projected base with Cap1, with no
                            ' month-to-date or projected days added.
                            If .Item("PGR1").Capturado = True Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                Pago1 = .Item("PGR1").Total
                            Else
                                ' Example: this period 1400, month-to-date 1400, daily salary 200
                                ' and 14 days left give 1400 + 1400 + 2800 = 5600.
                                Pago1 = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * DiasImssAcumulados
                            End If

                            ' The test is on this period's PGR1, not on the projected base, so a
                            ' zero-pay period yields zero tax and credit even if earlier periods
                            ' paid.
                            If .Item("PGR1").Total > 0 Then

                                TablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Pago1)
                                TablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Pago1)
                                TablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Pago1)

                                If .Item("IMP1").Capturado = True Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                Else
                                    Lim_inf = TablaImpuestos113.LimiteInferior
                                    Cuota_Fija = TablaImpuestos113.CuotaFija
                                    PctSubsidio = TablaImpuestos113.Excedente / 100
                                    ImpuestoMensual = (Pago1 - Lim_inf) * PctSubsidio + Cuota_Fija
                                    ' Only the part of the month's tax not already charged this
                                    ' month is posted, so successive periods together reach the
                                    ' projected monthly tax.
                                    .Item("IMP1").Total = ImpuestoMensual - mANUALES.Item("IMP1").AcumuladoMensual
                                End If

                                If .Item("CRED").Capturado = True Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                Else
                                    Cuota_Fija = TablaImpuestos115.CuotaFija
                                    ' The credit follows the same rule: the 115 bracket amount
                                    ' less the credit already granted this month.
                                    .Item("CRED").Total = Cuota_Fija - mANUALES.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("SUBS").Total = 0
                            End If

                            ' The net is split into 51 or 51A; when it is zero, neither concept is
                            ' changed here.
                            IsptNeto = .Item("IMP1").Total - .Item("CRED").Total
                            If IsptNeto > 0 Then
                                ' Before month end the month-to-date 51A amount is subtracted from
                                ' a positive net.
                                If Not mPERIODO.IsMesFin Then
                                    .Item("51").Total = IsptNeto - mANUALES.Item("51A").AcumuladoMensual
                                Else
                                    ' At month end the result is prorated by days: net over the
                                    ' month's day count, times paid days less absences. Example:
                                    ' net 280, 28-day month, 28 paid days and 2 absences give 10 ×
                                    ' 26 = 260.
                                    .Item("51").Total = ((IsptNeto - mANUALES.Item("51A").AcumuladoMensual) / DiasSubsidioPattyn) * (DiasSumaPagados31 - .Item("DAUS").Total)
                                End If
                                .Item("51A").Total = 0

                            ElseIf IsptNeto < 0 Then

                                If Not mPERIODO.IsMesFin Then
                                    Select Case mPERIODO.TipoNomina.ToString().Trim()
                                        Case "6"
                                            ' Type 6 scales the negative amount by the share of
                                            ' this period's days not absent. For example, -70 over
                                            ' 7 days with 1 absence gives -60. With no paid days
                                            ' nothing is charged.
                                            If DiasImssPorPagar <> 0 Then
                                                .Item("51A").Total = (IsptNeto / DiasImssPorPagar) * (DiasImssPorPagar - .Item("DAUS").Total)
                                            Else
                                                .Item("51A").Total = 0
                                            End If
                                        Case Else
                                            .Item("51A").Total = IsptNeto
                                    End Select

                                Else
                                    ' Same month-end prorating as for a positive net, but without
                                    ' subtracting the month-to-date 51A.
                                    .Item("51A").Total = (IsptNeto / DiasSubsidioPattyn) * (DiasSumaPagados31 - .Item("DAUS").Total)
                                End If
                                .Item("51").Total = 0
                            End If

                            ' Capture overrides: 51 takes its first nonzero capture and clears
                            ' 51A; the 51A check runs next, so it wins when both are captured.
                            If .Item("51").Capturado = True Then
                                If Not .Item("51").Cap1 = 0 Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf Not .Item("51").Cap2 = 0 Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf Not .Item("51").Cap3 = 0 Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If
                                .Item("51A").Total = 0
                            End If
                            If .Item("51A").Capturado = True Then
                                If Not .Item("51A").Cap1 = 0 Then
                                    .Item("51A").Total = .Item("51A").Cap1
                                ElseIf Not .Item("51A").Cap2 = 0 Then
                                    .Item("51A").Total = .Item("51A").Cap2
                                ElseIf Not .Item("51A").Cap3 = 0 Then
                                    .Item("51A").Total = .Item("51A").Cap3
                                End If
                                .Item("51").Total = 0
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the month's tax and credit as d_51_ISPT_Proyecta does, but charges only this
    ''' period's share of each by paid days before month end and reconciles at month end. A negative
    ''' net is withheld until month end, where it is prorated by the days paid in the month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Pago1 As Double
        Dim IsptNeto As Double
        Dim ImpuestoMensual As Double
        Dim ImpuestoSemanal As Double
        Dim ImpuestoMensualCapturado As Double
        Dim ImpuestoMensualCapturadoAnt As Double
        Dim ImpuestoTotalAnt As Double
        Dim IsptNetoProy As Double
        Dim SecuenciasRestantes As Double
        Dim DiasSubsidioPattyn As Integer
        Dim DiasPagadosImp1 As Integer
        Dim DiasImssPorPagar As Double
        Dim DiasPorProyectar As Double
        Dim DiasSumaPagados31 As Integer
        Dim DiasImssAcumulados As Double
        Dim TablaImpuestos113 As CLS_TABLAS_IMPUESTOS
        Dim TablaImpuestos114 As CLS_TABLAS_IMPUESTOS
        Dim TablaImpuestos115 As CLS_TABLAS_IMPUESTOS
        Dim Lim_inf As Double
        Dim Cuota_Fija As Double
        Dim PctSubsidio As Double
        Dim SecuenciasFaltantes As Integer
        Dim ImpuestoPagado As Double

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            ' Sequences left including the current one, floored at one; for
                            ' example 4 − 3 + 1 = 2.
                            SecuenciasRestantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            If SecuenciasRestantes <= 0 Then SecuenciasRestantes = 1


                            ' Unlike the Proyecta method, the per-sequence days depend only on
                            ' Categoria; payroll type does not change them here.
                            DiasPagadosImp1 = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                            ' DiasImssAcumulados excludes the current period and extends the base;
                            ' DiasPorProyectar on the line below includes it and is the divisor.
                            ' Example: 3 weekly sequences left give 14 and 21.
                            DiasImssAcumulados = IIf(mPERIODO.IsMesFin, 0, SecuenciasRestantes * DiasPagadosImp1)
                            If DiasImssAcumulados > 0 Then DiasImssAcumulados = DiasImssAcumulados - DiasPagadosImp1
                            ' DiasPorProyectar is zero at month end, but it is used as a divisor
                            ' only in the non-month-end branches, where the floor on
                            ' SecuenciasRestantes keeps it at least 7 or 15.
                            DiasPorProyectar = IIf(mPERIODO.IsMesFin, 0, SecuenciasRestantes * DiasPagadosImp1)
                            DiasSubsidioPattyn = mPERIODO.SecuenciasMes * DiasPagadosImp1

                            DiasImssPorPagar = (.Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total)
                            DiasSumaPagados31 = DiasImssPorPagar + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                            ' A captured PGR1 replaces the projected base with Cap1 alone.
                            If .Item("PGR1").Capturado = True Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                Pago1 = .Item("PGR1").Total
                            Else
                                ' The base is this period plus month-to-date pay plus the daily
                                ' salary for the projected remaining days.
                                Pago1 = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * DiasImssAcumulados
                            End If

                            If .Item("PGR1").Total > 0 Then

                                TablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Pago1)
                                TablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Pago1)
                                TablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Pago1)

                                If .Item("IMP1").Capturado = True Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                Else
                                    Lim_inf = TablaImpuestos113.LimiteInferior
                                    Cuota_Fija = TablaImpuestos113.CuotaFija
                                    PctSubsidio = TablaImpuestos113.Excedente / 100
                                    ImpuestoMensual = (Pago1 - Lim_inf) * PctSubsidio + Cuota_Fija
                                    ' Only "SEMANAL" and "QUINCENAL" assign IMP1 here; for any
                                    ' other Categoria IMP1 keeps its previous value when not
                                    ' captured.
                                    If mPERIODO.Categoria = "SEMANAL" Then
                                        If mPERIODO.IsMesFin Then
                                            If DiasSumaPagados31 + DiasImssPorPagar = 0 Then
                                                .Item("IMP1").Total = 0
                                            Else
                                                .Item("IMP1").Total = ImpuestoMensual - mANUALES.Item("IMP1").AcumuladoMensual
                                            End If
                                        Else
                                            If DiasSumaPagados31 + DiasImssPorPagar = 0 Then
                                                .Item("IMP1").Total = 0
                                            Else
                                                ' Weekly, before month end: the tax still owed this
                                                ' month is spread over the remaining days and this
                                                ' period's paid days are charged. Example: monthly
                                                ' 900, 300 already charged, 21 days left, 7 paid
                                                ' gives 600 / 21 × 7 = 200.
                                                .Item("IMP1").Total = ((ImpuestoMensual - mANUALES.Item("IMP1").AcumuladoMensual) / DiasPorProyectar) * DiasImssPorPagar
                                            End If
                                        End If
                                    End If
                                    ' In every branch a zero paid-day sum, current plus
                                    ' month-to-date, gives zero tax.
                                    If mPERIODO.Categoria = "QUINCENAL" Then
                                        If mPERIODO.IsMesFin Then
                                            If DiasSumaPagados31 + DiasImssPorPagar = 0 Then
                                                .Item("IMP1").Total = 0
                                            Else
                                                .Item("IMP1").Total = ImpuestoMensual - mANUALES.Item("IMP1").AcumuladoMensual
                                            End If
                                        Else
                                            If DiasSumaPagados31 + DiasImssPorPagar = 0 Then
                                                .Item("IMP1").Total = 0
                                            Else
                                                ' Half-monthly, before month end, the full monthly
                                                ' tax is spread without first subtracting the tax
                                                ' already charged this month, unlike the weekly
                                                ' branch.
                                                .Item("IMP1").Total = (ImpuestoMensual / DiasPorProyectar) * DiasImssPorPagar
                                            End If
                                        End If
                                    End If

                                End If
                                If .Item("CRED").Capturado = True Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                Else
                                    Cuota_Fija = TablaImpuestos115.CuotaFija
                                    ' A positive credit is charged with the same weekly and
                                    ' half-monthly rules as the tax, and again only these two
                                    ' Categoria values assign it.
                                    If Cuota_Fija > 0 Then
                                        If mPERIODO.Categoria = "SEMANAL" Then
                                            If mPERIODO.IsMesFin Then
                                                If DiasSumaPagados31 + DiasImssPorPagar = 0 Then
                                                    .Item("CRED").Total = 0
                                                Else
                                                    .Item("CRED").Total = Cuota_Fija - mANUALES.Item("CRED").AcumuladoMensual
                                                End If
                                            Else
                                                If DiasSumaPagados31 + DiasImssPorPagar = 0 Then
                                                    .Item("CRED").Total = 0
                                                Else
                                                    .Item("CRED").Total = ((Cuota_Fija - mANUALES.Item("CRED").AcumuladoMensual) / DiasPorProyectar) * DiasImssPorPagar
                                                End If
                                            End If
                                        End If
                                        If mPERIODO.Categoria = "QUINCENAL" Then
                                            If mPERIODO.IsMesFin Then
                                                If DiasSumaPagados31 + DiasImssPorPagar = 0 Then
                                                    .Item("CRED").Total = 0
                                                Else
                                                    .Item("CRED").Total = Cuota_Fija - mANUALES.Item("CRED").AcumuladoMensual
                                                End If
                                            Else
                                                If DiasSumaPagados31 + DiasImssPorPagar = 0 Then
                                                    .Item("CRED").Total = 0
                                                Else
                                                    .Item("CRED").Total = (Cuota_Fija / DiasPorProyectar) * DiasImssPorPagar
                                                End If
                                            End If
                                        End If
                                    Else
                                        .Item("CRED").Total = 0
                                        ' When the bracket gives no credit, any credit granted
                                        ' earlier in the month is reversed: month-to-date 120
                                        ' becomes −120 here.
                                        If mANUALES.Item("CRED").AcumuladoMensual > 0 Then .Item("CRED").Total = mANUALES.Item("CRED").AcumuladoMensual * -1
                                    End If
                                End If
                            Else
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                            End If

                            ' A positive net goes to 51 and a negative one to 51A; zero leaves
                            ' both unchanged in this method.
                            IsptNeto = .Item("IMP1").Total - .Item("CRED").Total
                            If IsptNeto > 0 Then
                                .Item("51").Total = IsptNeto
                                .Item("51A").Total = 0
                            ElseIf IsptNeto < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = IsptNeto
                            End If
                            ' Before month end a negative net is not posted: 51 and 51A are
                            ' cleared and CRED is set equal to IMP1, so the stored net for the
                            ' period is zero.
                            If Not mPERIODO.IsMesFin And .Item("51A").Total <> 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                                .Item("CRED").Total = .Item("IMP1").Total
                            End If

                            ' At month end a negative net is prorated by the days paid this month
                            ' over the month's day count, counting month-to-date DVIG and SEPD
                            ' plus this period's days. Example: −100 with 21 of 28 days gives −75.
                            If mPERIODO.IsMesFin And .Item("51A").Total < 0 Then
                                .Item("51A").Total = (.Item("51A").Total / DiasSubsidioPattyn) * (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + DiasImssPorPagar)
                            End If

                            ' Capture overrides run last; 51 is applied first and 51A second, so a
                            ' captured 51A prevails when both are flagged.
                            If .Item("51").Capturado = True Then
                                If Not .Item("51").Cap1 = 0 Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf Not .Item("51").Cap2 = 0 Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf Not .Item("51").Cap3 = 0 Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If
                                .Item("51A").Total = 0
                            End If
                            If .Item("51A").Capturado = True Then
                                If Not .Item("51A").Cap1 = 0 Then
                                    .Item("51A").Total = .Item("51A").Cap1
                                ElseIf Not .Item("51A").Cap2 = 0 Then
                                    .Item("51A").Total = .Item("51A").Cap2
                                ElseIf Not .Item("51A").Cap3 = 0 Then
                                    .Item("51A").Total = .Item("51A").Cap3
                                End If
                                .Item("51").Total = 0
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
#End Region

End Class
