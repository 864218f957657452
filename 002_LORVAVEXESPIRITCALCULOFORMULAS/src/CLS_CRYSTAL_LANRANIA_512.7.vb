' Payroll formulas for the income-tax withholding concepts; each method reads and writes entries
' of a shared concept collection keyed by concept code, using their Total, Cap1 to Cap3,
' Capturado, Exento, Gravado and Saldo. Results pass between methods only through those entries.
' d_51_ISPT_SA_ derives IMP1, SUBS, SUBN, CRED, 51 and 51A from PGR1, DNOM and DPEND;
' d_51x_REGLAMENTO_86_ sums concept taxes into 51B and clears the regular withholding in some
' special periods; d_51J_IVA_CAUSADO_HONORARIOS_ produces the 51J that d_51F_IVA_RETENIDO_ reads.
' Where a method consults captured amounts, they override computed ones, either as the first
' nonzero of Cap1, Cap2 and Cap3 or as Cap1 alone. Every method traps exceptions, shows a message
' box and sets no return value, so its results exist only as changes to the collection.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO


#Region "S"
    ''' <summary>
    ''' Computes the period's withholding from the period's taxable amount in PGR1. It projects that
    ''' amount to a 30.4166-day month, applies the monthly tax, subsidy and credit tables, and
    ''' scales each monthly result back to the period's days. It then nets them into 51 when tax
    ''' exceeds subsidy plus credit, or into 51A (zero or negative) otherwise. It also overwrites
    ''' PGR1's stored Total when PGR1 has a nonzero captured amount.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO
            oPERIODO = mPERIODO
            'Actualizado: Agos 2022.
            Dim vTABLA As System.Data.DataTable
            Dim LimiteInferior, CuotaFija, Excedente, ISR As Double
            Dim LimiteInferiorS, CuotaFijaS, ExcedenteS, ISRS As Double
            Dim BaseGravable, SueldoGravado, CASubsEmpleo, SubsidioEmpleo As Double
            Dim DiasPeriodo As Double
            DiasPeriodo = gPARAMS02.DiasProyecta
            ' Only this fixed 30.4166 reaches the projections and back-conversions below.
            DiasPeriodo = 30.4166
            Dim PGR1, PGR, DUMMY As Double
            ' Every per-period amount is converted to a 30.4166-day month by dividing by DUMMY.
            ' When DNOM plus DPEND is zero, the monthly figure is taken as 0, so every total
            ' below that is scaled by DUMMY comes out as 0.
            DUMMY = oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total
            ' Example: a PGR1 Total of 6000 over 15 days (DNOM 15, DPEND 0) projects to 6000 / 15
            ' * 30.4166 = 12166.64 for the month.
            PGR1 = oCONCEPTOS("PGR1").Total / DUMMY * DiasPeriodo
            ' The first nonzero of Cap1, Cap2, Cap3 replaces PGR1's stored Total, not just the
            ' local value, so later readers of PGR1 see the captured amount. No Capturado check is
            ' made here, and the projection is redone on the new Total.
            If oCONCEPTOS("PGR1").Cap1 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
                PGR1 = oCONCEPTOS("PGR1").Total / DUMMY * DiasPeriodo
            ElseIf oCONCEPTOS("PGR1").Cap2 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap2
                PGR1 = oCONCEPTOS("PGR1").Total / DUMMY * DiasPeriodo
            ElseIf oCONCEPTOS("PGR1").Cap3 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap3
                PGR1 = oCONCEPTOS("PGR1").Total / DUMMY * DiasPeriodo
            End If
            ' Double division by zero yields Infinity or NaN instead of raising an error, so this
            ' reset keeps the table lookups on a finite base.
            If DUMMY = 0 Then PGR1 = 0

            Dim TablaImpuesto As CLS_TABLAS_IMPUESTOS
            ' All three lookups key on the projected monthly base: 113 supplies the tax bracket,
            ' 114 the subsidy bracket, and 115 the fixed amount that becomes CRED.
            TablaImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
            Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS
            TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
            Dim TablaNOSubsidio As CLS_TABLAS_IMPUESTOS
            TablaNOSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)
            LimiteInferior = TablaImpuesto.LimiteInferior
            CuotaFija = TablaImpuesto.CuotaFija
            ' The table holds the rate as a percentage, so 10 becomes 0.10 here.
            Excedente = TablaImpuesto.Excedente / 100
            ' Marginal bracket formula. Example: base 12166.64, lower limit 10000, rate 0.10 and
            ' fixed fee 500 give (2166.64 * 0.10) + 500 = 716.66 for the month.
            ISR = ((PGR1 - LimiteInferior) * Excedente) + CuotaFija

            ' Back to the period: 716.66 / 30.4166 * 15 ≈ 353.42.
            oCONCEPTOS("IMP1").Total = ISR / DiasPeriodo * DUMMY
            ' Only an IMP1 flagged as captured takes the first nonzero captured amount; a captured
            ' flag with all three amounts zero keeps the computed tax.
            If oCONCEPTOS("IMP1").Capturado Then
                If Not oCONCEPTOS("IMP1").Cap1 = 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
                ElseIf Not oCONCEPTOS("IMP1").Cap2 = 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap2
                ElseIf Not oCONCEPTOS("IMP1").Cap3 = 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap3
                End If
            End If

            LimiteInferiorS = TablaSubsidio.LimiteInferior
            CuotaFijaS = TablaSubsidio.CuotaFija
            ExcedenteS = TablaSubsidio.Excedente / 100
            ' The bracket excess is multiplied by both the tax-table rate and the subsidy-table
            ' rate, the subsidy fixed amount is added, and gPARAMS02.FactorSubcidio scales the
            ' result.
            SubsidioEmpleo = (((PGR1 - LimiteInferiorS) * Excedente * ExcedenteS) + CuotaFijaS) * gPARAMS02.FactorSubcidio
            oCONCEPTOS("SUBS").Total = SubsidioEmpleo / DiasPeriodo * DUMMY
            ' SUBN receives the part of the unfactored subsidy that the factor removed, so SUBS
            ' plus SUBN equals the unfactored figure scaled to the period. With a factor of 1,
            ' SUBN is 0.
            oCONCEPTOS("SUBN").Total = (((PGR1 - LimiteInferiorS) * Excedente * ExcedenteS) + CuotaFijaS - SubsidioEmpleo) / DiasPeriodo * DUMMY

            Dim CuotaFijaSN As Double
            CuotaFijaSN = TablaNOSubsidio.CuotaFija
            ' CRED is scaled to the period like IMP1, but its captured amounts override without
            ' checking Capturado, as do 51A's further down.
            oCONCEPTOS("CRED").Total = CuotaFijaSN / DiasPeriodo * DUMMY
            If Not oCONCEPTOS("CRED").Cap1 = 0 Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
            ElseIf Not oCONCEPTOS("CRED").Cap2 = 0 Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap2
            ElseIf Not oCONCEPTOS("CRED").Cap3 = 0 Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap3
            End If
            Dim DIFF As Double
            ' DIFF nets the final totals, so any captured overrides above already flow into it.
            ' Example: IMP1 353.42, SUBS 200 and CRED 50 give 103.42 in 51 and 0 in 51A; with SUBS
            ' 400 the result is -96.58 in 51A and 0 in 51.
            DIFF = oCONCEPTOS("IMP1").Total - (oCONCEPTOS("SUBS").Total + oCONCEPTOS("CRED").Total)

            If DIFF > 0 Then
                Dim OBJ As CLS_CONCEPTO
                OBJ = oCONCEPTOS("51")
                OBJ.Total = DIFF
                oCONCEPTOS("51A").Total = 0
            Else
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = DIFF
            End If
            ' These captured overrides run after the netting, so they can leave 51 and 51A nonzero
            ' at the same time.
            If oCONCEPTOS("51").Capturado = True Then
                If Not oCONCEPTOS("51").Cap1 = 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
                ElseIf Not oCONCEPTOS("51").Cap2 = 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
                ElseIf Not oCONCEPTOS("51").Cap3 = 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3
                End If
            End If
            If Not oCONCEPTOS("51A").Cap1 = 0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
            ElseIf Not oCONCEPTOS("51A").Cap2 = 0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2
            ElseIf Not oCONCEPTOS("51A").Cap3 = 0 Then
                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3
            End If
        Catch ex As Exception
            ' An exception leaves every total assigned before it in the collection and reports the
            ' worker's Clave.
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the tax attributable to concepts 30, 21, 29 and 08A, each only when marked with
    ''' Reglamento 86, and sums them into 51B. Each concept's income is spread over a year, and a
    ''' 30-day slice of it is added to 30 days of salary. The tax increase over salary alone,
    ''' divided by that slice, gives a rate that is then applied to the full income.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            Dim SUELDO30D, INGRESOS30, PERIODO30, FACTOR30, INGRESOS365, SUELDO365D, ISR1, ISR2, ISR As Double
            Dim Dias As Integer
            Dim impuestoBase As New CLS_IMPUESTOS
            Dim impActual As New CLS_IMPUESTOS
            Dim impConcepto As New CLS_IMPUESTOS
            Dim imp30, imp21, imp29, imp08A As Double


            imp29 = 0
            imp30 = 0
            imp21 = 0
            Dias = 30

            SUELDO30D = mTRABAJADOR.SueldoDiario * Dias

            ' Tax on 30 days of salary alone, e.g. SueldoDiario 500 gives 15000. Its ISPT is the
            ' reference subtracted in every branch below.
            impuestoBase.CalculoReglamento113SinSubsEmp_(SUELDO30D)

            If oCONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B replaces only concept 30's computation. The other concepts are
                ' still computed, but their sum is discarded at the end because a captured 51B
                ' takes Cap1 as its Total.
                If oCONCEPTOS("51B").Capturado Then
                    imp30 = oCONCEPTOS("51B").Cap1
                Else
                    ' Only the non-exempt part of 30 is taxed, and 21 below does the same with
                    ' EX21. Concepts 29 and 08A use their full totals.
                    INGRESOS30 = (oCONCEPTOS("30").Total - oCONCEPTOS("EX30").Total)
                    ' Example: income 10000 gives 10000 / 365 * 30 = 821.92. If tax on 15821.92
                    ' exceeds tax on 15000 by 150, the rate is 150 / 821.92 = 0.1825 and imp30 =
                    ' 10000 * 0.1825 = 1825.
                    INGRESOS365 = INGRESOS30 / 365 * Dias
                    SUELDO365D = SUELDO30D + INGRESOS365
                    impActual.CalculoReglamento113SinSubsEmp_(SUELDO365D)
                    ISR = impActual.ISPT - impuestoBase.ISPT
                    ' Zero income would make the rate 0 / 0, so the amount is set to 0 directly.
                    If INGRESOS365 <> 0 Then
                        FACTOR30 = ISR / INGRESOS365
                        imp30 = INGRESOS30 * FACTOR30
                    Else
                        imp30 = 0
                    End If
                    ' A nonzero captured Cap1 on 890Z or 590Z cancels concept 30's tax.
                    ' d_51D_AjusteAnualIspt writes only those concepts' Totals, not Cap1 or
                    ' Capturado.
                    If (oCONCEPTOS("890Z").Capturado Or oCONCEPTOS("590Z").Capturado) And (oCONCEPTOS("890Z").Cap1 <> 0 Or oCONCEPTOS("590Z").Cap1 <> 0) Then imp30 = 0
                End If
            Else
                imp30 = 0
            End If
            If oCONCEPTOS("21").Reglamento = 86 Then
                INGRESOS30 = (oCONCEPTOS("21").Total - oCONCEPTOS("EX21").Total)
                INGRESOS365 = INGRESOS30 / 365 * Dias
                SUELDO365D = SUELDO30D + INGRESOS365
                ' impConcepto is reused for 21, 29 and 08A; each branch recalculates it on its own
                ' base before reading ISPT.
                impConcepto.CalculoReglamento113SinSubsEmp_(SUELDO365D)
                ISR = impConcepto.ISPT - impuestoBase.ISPT
                If INGRESOS365 <> 0 Then
                    FACTOR30 = ISR / INGRESOS365
                    imp21 = INGRESOS30 * FACTOR30
                Else
                    imp21 = 0
                End If
            Else
                imp21 = 0
            End If
            If oCONCEPTOS("29").Reglamento = 86 Then
                INGRESOS30 = (oCONCEPTOS("29").Total)
                INGRESOS365 = INGRESOS30 / 365 * Dias
                SUELDO365D = SUELDO30D + INGRESOS365
                impConcepto.CalculoReglamento113SinSubsEmp_(SUELDO365D)
                ISR = impConcepto.ISPT - impuestoBase.ISPT
                If INGRESOS365 <> 0 Then
                    FACTOR30 = ISR / INGRESOS365
                    imp29 = INGRESOS30 * FACTOR30
                Else
                    imp29 = 0
                End If
            Else
                imp29 = 0
            End If

            If oCONCEPTOS("08A").Reglamento = 86 Then
                INGRESOS30 = (oCONCEPTOS("08A").Total)
                INGRESOS365 = INGRESOS30 / 365 * Dias
                SUELDO365D = SUELDO30D + INGRESOS365
                impConcepto.CalculoReglamento113SinSubsEmp_(SUELDO365D)
                ISR = impConcepto.ISPT - impuestoBase.ISPT
                If INGRESOS365 <> 0 Then
                    FACTOR30 = ISR / INGRESOS365
                    imp08A = INGRESOS30 * FACTOR30
                Else
                    imp08A = 0
                End If
            Else
                imp08A = 0
            End If
            If oCONCEPTOS("51B").Capturado Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
            Else
                oCONCEPTOS("51B").Total = imp30 + imp21 + imp29 + imp08A
                ' A negative sum is floored at 0; a captured 51B is taken as is, even if negative.
                If oCONCEPTOS("51B").Total < 0 Then oCONCEPTOS("51B").Total = 0
            End If
            ' In periods flagged IsEspecial but not IsEspecial2, the regular withholding written
            ' by d_51_ISPT_SA_ is cleared. That clearing holds only if this method runs after that
            ' one.
            If mPERIODO.IsEspecial And (Not mPERIODO.IsEspecial2) Then
                oCONCEPTOS("51A").Total = 0
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("IMP1").Total = 0
                oCONCEPTOS("CRED").Total = 0
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_CRYSTAL_LANRANIA_512.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unless 51C is captured, sets it to PGR3 taxed at the average rate on a full calendar month
    ''' of salary. The month is the one containing the period's FechaInicial, so its day count
    ''' ranges from 28 to 31.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim obj As CLS_CONCEPTO
            obj = mCONCEPTOS("51C")
            ' For a captured 51C the first nonzero amount wins. If all three are zero, 51C is
            ' forced to 0 rather than computed.
            If obj.Capturado Then
                If Not obj.Cap1 = 0 Then
                    obj.Total = obj.Cap1
                ElseIf Not obj.Cap2 = 0 Then
                    obj.Total = obj.Cap2
                ElseIf Not obj.Cap3 = 0 Then
                    obj.Total = obj.Cap3
                Else
                    obj.Total = 0
                End If
            Else
                Dim impBASE As New CLS_IMPUESTOS
                Dim DiasPeriodo As Integer
                DiasPeriodo = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                Dim mSueldoDiario, Quincena, CuotaDiaria, PagoMes, MontoMes, Factor, ISRNuevo, KGR3 As Double
                Factor = 0
                mSueldoDiario = mTRABAJADOR.SueldoDiario * DiasPeriodo
                impBASE.CalculoReglamento113SinSubsEmp_(mSueldoDiario)
                ' For example, 300 * 31 = 9300 with a tax of 930 gives a factor of 0.1, so a PGR3
                ' of 5000 gives 500. A zero SueldoDiario leaves the factor at 0.
                If mSueldoDiario <> 0 Then
                    Factor = impBASE.ISPT / mSueldoDiario
                End If
                KGR3 = mCONCEPTOS("PGR3").Total
                ISRNuevo = KGR3 * Factor
                ' A negative result moves its absolute value into concept 800 and leaves 51C at 0.
                If ISRNuevo < 0 Then
                    mCONCEPTOS("800").Total = ISRNuevo * -1
                    obj.Total = 0
                Else
                    obj.Total = ISRNuevo
                End If
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Moves a captured 51D amount into 890Z as a positive figure when Cap1 is negative, or into
    ''' 590Z when Cap1 is positive, then clears all of 51D including its captured flag. Because the
    ''' flag is cleared, a second call on the same collection does nothing, so the captured entry is
    ''' consumed once. A captured zero simply clears 51D.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim obj As CLS_CONCEPTO
            obj = mCONCEPTOS("51D")


            If obj.Capturado Then
                If Not obj.Cap1 = 0 Then
                    If obj.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = obj.Cap1 * -1
                    ElseIf obj.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = obj.Cap1
                    End If
                End If
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Replaces 51B's Total with its first nonzero captured amount regardless of Capturado. If all
    ''' three are zero, the Total from earlier steps, such as d_51x_REGLAMENTO_86_'s sum, is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If Not oCONCEPTOS("51B").Cap1 = 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
            ElseIf Not oCONCEPTOS("51B").Cap2 = 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap2
            ElseIf Not oCONCEPTOS("51B").Cap3 = 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap3
            End If


        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' A captured 51C uses Cap1 alone; Cap2 and Cap3 are not consulted, and a zero Cap1
            ' gives 0.
            If mCONCEPTOS("51C").Capturado Then
                If Not mCONCEPTOS("51C").Cap1 = 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    Dim sSALDO As CLS_SALDOS
                    ' Each 51C balance contributes its installment Descuento while the balance
                    ' exceeds it, and otherwise the remainder. Saldo 1000 with Descuento 300 adds
                    ' 300 and leaves 700; Saldo 200 adds 200 and leaves 0. The Total is
                    ' incremented rather than assigned, so it builds on the existing 51C Total and
                    ' across several 51C balances, while Saldo keeps only the last balance's
                    ' remainder.
                    For Each sSALDO In mSALDOS
                        If sSALDO.ClaveConcepto = "51C" Then
                            Dim mDIF As Double
                            mDIF = sSALDO.Saldo - sSALDO.Descuento
                            mCONCEPTOS("51C").Total += IIf(mDIF > 0, sSALDO.Descuento, sSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mDIF > 0, mDIF, 0)
                        End If
                    Next
                End If
            End If


        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first nonzero captured amount to 51E without checking Capturado, and keeps the
    ''' existing Total when all three are zero.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If Not oCONCEPTOS("51E").Cap1 = 0 Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap1
            ElseIf Not oCONCEPTOS("51E").Cap2 = 0 Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap2
            ElseIf Not oCONCEPTOS("51E").Cap3 = 0 Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap3
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

#End Region

#Region "B"
#End Region

#Region "C"
#End Region

#Region "D"


#End Region

#Region "E"
    ''' <summary>
    ''' A captured 51B takes Cap1 even when it is zero. In every case Exento and Gravado are zeroed,
    ''' so no exempt or taxable split survives on this concept.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51B").Capturado Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
            End If
            oCONCEPTOS("51B").Exento = 0
            oCONCEPTOS("51B").Gravado = 0
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same treatment for 51C. The captured branch gives the same Total as d_51C_AJUSTE_CREDITO_'s,
    ''' but uncaptured entries get no balance handling here.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51C").Capturado Then
                oCONCEPTOS("51C").Total = oCONCEPTOS("51C").Cap1
            End If
            oCONCEPTOS("51C").Exento = 0
            oCONCEPTOS("51C").Gravado = 0
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' If d_51D_AjusteAnualIspt has already run, Capturado is cleared and the Total is 0, so this
    ''' call only zeroes Exento and Gravado.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51D").Capturado Then
                oCONCEPTOS("51D").Total = oCONCEPTOS("51D").Cap1
            End If
            oCONCEPTOS("51D").Exento = 0
            oCONCEPTOS("51D").Gravado = 0
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike d_51E_ComplementoSubsidioEmpleo, this requires Capturado and uses Cap1 alone.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51E").Capturado Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap1
            End If
            oCONCEPTOS("51E").Exento = 0
            oCONCEPTOS("51E").Gravado = 0
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F"
    ''' <summary>
    ''' An uncaptured 51F is two thirds of 51J with the sign flipped. Example: 01A 10000 gives 51J
    ''' -1600, so 51F is 1066.67. It reads 51J's current Total, so d_51J_IVA_CAUSADO_HONORARIOS_
    ''' must run first in the same pass.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51F").Capturado Then
                oCONCEPTOS("51F").Total = oCONCEPTOS("51F").Cap1
            Else
                oCONCEPTOS("51F").Total = (oCONCEPTOS("51J").Total / 3) * 2 * -1
            End If
            oCONCEPTOS("51F").Exento = 0
            oCONCEPTOS("51F").Gravado = 0
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "G"
    ''' <summary>
    ''' 51G is always 10% of 01A's Total, e.g. 1000 on 10000. Capturado and the captured amounts are
    ''' never consulted, and Exento and Gravado are left as they were.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO
            oPERIODO = mPERIODO
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS
            oANUALES = mANUALES
            'Actualizado: Agos 2022.
            Dim vTABLA As System.Data.DataTable
            Dim LimiteInferior, CuotaFija, Excedente, ISR, Base As Double
            Dim LimiteInferiorS, CuotaFijaS, ExcedenteS, ISRS As Double
            Dim BaseGravable, SueldoGravado, CASubsEmpleo, SubsidioEmpleo As Double

            Dim Base01A, impISR As Double
            Base01A = oCONCEPTOS("01A").Total
            impISR = Base01A * 0.1
            oCONCEPTOS("51G").Total = impISR
            Exit Function
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51H takes Cap1 even when zero; its exempt and taxable parts are always cleared.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51H").Capturado Then
                oCONCEPTOS("51H").Total = oCONCEPTOS("51H").Cap1
            End If
            oCONCEPTOS("51H").Exento = 0
            oCONCEPTOS("51H").Gravado = 0
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51I: Cap1 when captured, otherwise the Total is left unchanged, and Exento
    ''' and Gravado are reset.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51I").Capturado Then
                oCONCEPTOS("51I").Total = oCONCEPTOS("51I").Cap1
            End If
            oCONCEPTOS("51I").Exento = 0
            oCONCEPTOS("51I").Gravado = 0
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' An uncaptured 51J is 16% of 01A stored as a negative amount. That sign is what makes 51F
    ''' come out positive.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51J").Capturado Then
                oCONCEPTOS("51J").Total = oCONCEPTOS("51J").Cap1
            Else
                oCONCEPTOS("51J").Total = (oCONCEPTOS("01A").Total) * 0.16 * -1
            End If
            oCONCEPTOS("51J").Exento = 0
            oCONCEPTOS("51J").Gravado = 0
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "H"
#End Region

#Region "I"
#End Region

#Region "J"
#End Region

#Region "K"
#End Region

#Region "L"
#End Region

#Region "M"
#End Region

#Region "N"
#End Region

#Region "O"
#End Region

#Region "P"
#End Region

#Region "Q"
#End Region

#Region "R"
#End Region

#Region "S"
#End Region

#Region "T"
#End Region

#Region "U"
#End Region

#Region "V"
#End Region

#Region "W"
#End Region

#Region "X"
#End Region

#Region "Y"
#End Region

#Region "Z"

#End Region

End Class
