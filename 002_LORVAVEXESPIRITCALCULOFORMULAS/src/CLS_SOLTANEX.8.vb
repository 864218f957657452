' Computes payroll concept amounts for one worker and period by reading and writing items of a
' concept collection keyed by code, where each item carries a Total, up to three captured values
' (Cap1 to Cap3), a Capturado flag and exempt and taxable parts. A captured value generally
' replaces the computed Total. The 51 family of methods takes a table row for an income base,
' computes IMP1 as (base minus LimiteInferior) times Excedente percent plus CuotaFija, and takes
' CRED from a second table's CuotaFija. It then nets IMP1 minus CRED into 51 when positive or 51A
' when negative, and uses month-to-date accumulations in mANUALES to subtract what earlier
' payrolls already recorded. p_50B adds into PGR1, which the 51 methods read, so 50B must run
' first for its amount to reach the tax base. Each method catches every exception and shows it in
' a MessageBox with its name, so items written before the failure keep their new values.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.APPFUNCIONES02

Partial Public Class CLS_SOLTANEX : Implements I_FORMULARIO


    ''' <summary>
    ''' Applies captured Cap1 to 50B when captured, then adds 50B's Total into PGR1 and makes all of
    ''' 50B taxable. Results go into the collection, not the return value.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS

                If .Item("50B").Capturado Then
                    .Item("50B").Total = .Item("50B").Cap1
                End If
                ' PGR1 is accumulated, not assigned, so each call adds 50B again; e.g. PGR1 1000
                ' and captured 50B 300 give PGR1 1300, and a second call would give 1600.
                .Item("PGR1").Total += .Item("50B").Total
                .Item("50B").Exento = 0
                ' With Exento forced to 0, Gravado always equals Total.
                .Item("50B").Gravado = .Item("50B").Total - .Item("50B").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies captured Cap1 to 56B, copies its Total to NOGR, and marks 56B as neither exempt nor
    ''' taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS

                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
                ' This is an assignment, so any NOGR Total set earlier is replaced by 56B's Total
                ' rather than summed with it.
                .Item("NOGR").Total = .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only copies Cap1 into 890Z's Total when 890Z is captured; otherwise the existing Total is
    ''' left unchanged.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' Same as the 890Z method but for concept 590Z: a captured Cap1 becomes the Total, else
    ''' nothing changes.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' Fills 51B with the extra table tax attributable to concepts 31 and 31A when their Reglamento
    ''' is 86. It compares the tax on a month base with the tax on that base plus a 30.4-day share
    ''' of the concept, and turns the difference into a rate applied to the full concept amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        ' mCanrgaImpuestosFiniquito holds the tax of the month base;
        ' mCargaImpuestosLiquidacionCosnSueldoAnual is recalculated for each concept, so each
        ' difference must be read before the next recalculation.
        Dim mCanrgaImpuestosFiniquito As New CLS_IMPUESTOS
        Dim mCargaImpuestosLiquidacionCosnSueldoAnual As New CLS_IMPUESTOS
        Dim mCanrgaImpuestosFiniquitoConSueldoAnual As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS
                ' Calendar days in the month of FechaInicial, so a 31-day month gives 31
                ' regardless of the period's own length.
                Dim mDIAS_PERIODO As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Daily wage times calendar days; e.g. 500 × 30 = 15000. Every concept's extra tax
                ' is measured against the tax on this amount.
                Dim mSueldoAnualInicial As Double = mTRABAJADOR.SueldoDiario * mDIAS_PERIODO
                Dim acumuladoISRPTU As Double = 0
                mCanrgaImpuestosFiniquito.CalculoReglamento113SinSubsEmp_(mSueldoAnualInicial)

                ' A captured 51B skips both concept calculations entirely.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1

                Else
                    If .Item("31").Reglamento = 86 Then

                        ' Only the part of 31 not covered by EX31 counts. Converting it to a
                        ' 30.4-day share: 36500 / 365 × 30.4 = 3040.
                        Dim mImporteConcepto31 As Double = .Item("31").Total - .Item("EX31").Total
                        Dim mDiasConcepto31 As Double = (mImporteConcepto31 / 365) * 30.4
                        Dim mSueldoAnualLiquidacion As Double = mSueldoAnualInicial + (mDiasConcepto31)
                        mCargaImpuestosLiquidacionCosnSueldoAnual.CalculoReglamento113SinSubsEmp_(mSueldoAnualLiquidacion)

                        ' If the tax on 18040 minus the tax on 15000 is 600, the rate becomes 600
                        ' / 3040 ≈ 0.1974 and the contribution is 36500 × 0.1974 ≈ 7204.
                        Dim mImporteISR As Double = mCargaImpuestosLiquidacionCosnSueldoAnual.ISPT - mCanrgaImpuestosFiniquito.ISPT

                        ' A zero share would make the rate a division by zero, so nothing is added
                        ' in that case.
                        If mDiasConcepto31 <> 0 Then
                            Dim IsrConcepto31 As Double = mImporteISR / mDiasConcepto31
                            acumuladoISRPTU += (mImporteConcepto31 * IsrConcepto31)
                        Else
                            acumuladoISRPTU += 0
                        End If
                    Else
                        acumuladoISRPTU += 0
                    End If

                    ' Unlike 31, 31A uses its whole Total with no exempt part subtracted.
                    If .Item("31A").Reglamento = 86 Then
                        Dim mImporteConcepto31A As Double = .Item("31A").Total
                        Dim mDiasConcepto31A As Double = (mImporteConcepto31A / 365) * 30.4
                        Dim mSueldoAnualLiquidacion31A As Double = mSueldoAnualInicial + (mDiasConcepto31A)
                        ' This recalculation overwrites the ISPT read for concept 31; that value
                        ' was already consumed into acumuladoISRPTU above.
                        mCargaImpuestosLiquidacionCosnSueldoAnual.CalculoReglamento113SinSubsEmp_(mSueldoAnualLiquidacion31A)

                        Dim mImporteISR31A As Double = mCargaImpuestosLiquidacionCosnSueldoAnual.ISPT - mCanrgaImpuestosFiniquito.ISPT
                        If mDiasConcepto31A <> 0 Then
                            Dim IsrConcepto31A As Double = mImporteISR31A / mDiasConcepto31A
                            acumuladoISRPTU += (mImporteConcepto31A * IsrConcepto31A)
                        Else
                            acumuladoISRPTU += 0
                        End If
                    Else
                        acumuladoISRPTU += 0
                    End If
                    ' Overwrites 51B with the sum; when neither 31 nor 31A has Reglamento 86, 51B
                    ' becomes 0.
                    .Item("51B").Total = acumuladoISRPTU
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaSegunTabla; being Overridable, a derived
    ''' class can replace it while keeping the same signature.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes IMP1 and CRED on either a month-to-date income or a projected month income, scales
    ''' them to the current days when projecting, and nets them into 51 or 51A. It then applies
    ''' month-end rules for negative IMP1 and finally the captured overrides of 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
            With mPERIODO
            With mANUALES
            With mCONCEPTOS
                '----------------------------------------------
                Dim mDIAS_PROYECTAR As Double = gPARAMS02.DiasProyecta
                Dim mDIAS_PERIODO As Integer = mPERIODO.Dias
                ' Expected days in the month: a category starting with "S" uses 7 per sequence,
                ' any other 15; e.g. 4 sequences of "S" give 28, 2 of another category give 30.
                Dim TOTAL_DIAS_MES As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7 * mPERIODO.SecuenciasMes, 15 * mPERIODO.SecuenciasMes)

                If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                    mDIAS_PERIODO += 1
                End If
                Dim mImporteReal As Double

                ' Net paid days in this payroll: the seven day concepts minus absences and
                ' incapacity; e.g. DVIG 7, DAUS 1 gives 6.
                Dim D_ACTUAL As Double = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("DIASX").Total
                D_ACTUAL -= .Item("DAUS").Total
                D_ACTUAL -= .Item("DINCAP").Total

                ' The same day count from earlier payrolls of the month, taken from the monthly
                ' accumulations.
                Dim D_NOMINA_ANTERIOR As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DFXV").AcumuladoMensual + mANUALES.Item("DIASX").AcumuladoMensual
                D_NOMINA_ANTERIOR -= mANUALES.Item("DAUS").AcumuladoMensual
                D_NOMINA_ANTERIOR -= mANUALES.Item("DINCAP").AcumuladoMensual
                Dim TOTAL_DIAS_PTU = D_ACTUAL + D_NOMINA_ANTERIOR
                '-------------------------------------------------------------------------
                If TOTAL_DIAS_PTU > TOTAL_DIAS_MES Then
                    TOTAL_DIAS_PTU = TOTAL_DIAS_MES
                End If
                ' Resetting first means the no-income branch and a zero net both leave these
                ' concepts at 0 instead of stale values.
                .Item("IMP1").Total = 0
                .Item("SUBS").Total = 0
                .Item("CRED").Total = 0


                .Item("51").Total = 0
                .Item("51A").Total = 0

                ' Needs both positive PGR1 and positive current days; otherwise the Else branch
                ' zeroes IMP1, SUBS and CRED.
                If .Item("PGR1").Total > 0 And D_ACTUAL > 0 Then 'porcec
                    ' Three bases: at month end, or when the month's days are already exceeded,
                    ' PGR1 plus PSGR from this and earlier payrolls; otherwise this payroll's
                    ' income projected to DiasProyecta days.
                    If mPERIODO.IsMesFin Then
                        mImporteReal = IIf(D_ACTUAL > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + .Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual), 0)

                    ElseIf D_ACTUAL + D_NOMINA_ANTERIOR > TOTAL_DIAS_MES Then
                        mImporteReal = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + .Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual
                    Else
                        ' E.g. PGR1 7000, PSGR 0, D_ACTUAL 7 and DiasProyecta 30.4 give a
                        ' projected base of 1000 × 30.4 = 30400.
                        mImporteReal = IIf(D_ACTUAL > 0, ((.Item("PGR1").Total + .Item("PSGR").Total) / D_ACTUAL) * mDIAS_PROYECTAR, 0)
                    End If
                    'En lol siguientes renglones lo capturado se paga completo
                    '******
                    If .Item("PGR1").Cap1 <> 0 Then
                        ' The first non-zero of Cap1, Cap2, Cap3 replaces both PGR1 and the base,
                        ' dropping projection and accumulation. This chain checks the values, not
                        ' the Capturado flag.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mImporteReal = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mImporteReal = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mImporteReal = .Item("PGR1").Total
                    End If
                    '******
                    Dim mCargaImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mImporteReal)
                    ' Each table call picks its row from mImporteReal; only the 113 row and the
                    ' CuotaFija of the 115 row are used below.
                    Dim mCargaSubsidios As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mImporteReal)
                    Dim mCargaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mImporteReal)
                    Dim Excedente As Double
                    Dim LimiteInferior As Double
                    Dim CuotaFija As Double
                    Dim ImpuestoSinDias As Double
                    '------------------------------------------------------
                    LimiteInferior = mCargaImpuestos.LimiteInferior
                    CuotaFija = mCargaImpuestos.CuotaFija
                    ' Excedente is stored as a percentage, so 10 becomes 0.10.
                    Excedente = mCargaImpuestos.Excedente / 100
                    'En el siguiente rengloneste calculoselo hacemos al total de la percepcion, no a los dias proyectados
                    ImpuestoSinDias = (mImporteReal - LimiteInferior) * Excedente + CuotaFija

                    ' With a month base, the tax already recorded earlier in the month is
                    ' subtracted. With a projected base, the tax is scaled to the current days;
                    ' e.g. 3000 / 30.4 × 7 ≈ 690.79.
                    If mPERIODO.IsMesFin Then
                        ImpuestoSinDias -= mANUALES.Item("IMP1").AcumuladoMensual

                    Else
                        If D_ACTUAL + D_NOMINA_ANTERIOR > TOTAL_DIAS_MES Then
                            ImpuestoSinDias -= mANUALES.Item("IMP1").AcumuladoMensual

                        Else
                            ImpuestoSinDias = (ImpuestoSinDias / mDIAS_PROYECTAR) * D_ACTUAL
                        End If
                    End If
                    .Item("IMP1").Total = ImpuestoSinDias
                    ' A captured IMP1 uses Cap1 only, unlike the three-value chain used for PGR1.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    .Item("SUBS").Total = 0
                    Dim CreditoSinDias As Double
                    '------------------------------------------------------
                    CreditoSinDias = mCargaCredito.CuotaFija

                    ' The credit follows the same rules as the tax: subtract the month's earlier
                    ' CRED, or scale to current days from DiasProyecta.
                    If mPERIODO.IsMesFin Then
                        CreditoSinDias -= mANUALES.Item("CRED").AcumuladoMensual
                    Else
                        If D_ACTUAL + D_NOMINA_ANTERIOR > TOTAL_DIAS_MES Then
                            CreditoSinDias -= mANUALES.Item("CRED").AcumuladoMensual
                        Else
                            CreditoSinDias = (CreditoSinDias / mDIAS_PROYECTAR) * D_ACTUAL
                        End If
                    End If
                    .Item("CRED").Total = CreditoSinDias
                    ' A captured CRED takes Cap1 after the computed value has been written.
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If

                Else 'si tiene prima
                    ' No positive income or no current days: all three concepts stay at zero, so
                    ' the net below is zero.
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                Dim TOTAL51 As Double
                ' SUBS is not subtracted here. E.g. IMP1 690.79 and CRED 120 give 51 = 570.79; a
                ' negative net goes to 51A with its sign; an exact zero leaves both at 0.
                TOTAL51 = .Item("IMP1").Total - .Item("CRED").Total
                If TOTAL51 > 0 Then

                    .Item("51").Total = TOTAL51
                    .Item("51A").Total = 0
                ElseIf TOTAL51 < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = TOTAL51

                End If
                '-----------------------------------------------
                'Claculo para el resumen de impuestos con inverso
                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                    ' Month-end block, run only when PERC is positive: days are counted against
                    ' the calendar length of the month of FechaInicial.
                    Dim mDiasPeriodo As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim mTotalDiasPagados As Double = 0
                    ' Paid days count only DVIG, SEPD, DPEND and DVAC, fewer concepts than
                    ' D_ACTUAL above.
                    mTotalDiasPagados += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total 'suma dias de nomina
                    ' Incapacity is taken as an absolute value, so a negative stored DINCAP still
                    ' reduces the paid days.
                    mTotalDiasPagados -= (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)) 'resta ausentismos nomina
                    mTotalDiasPagados += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual 'suma dias otras nominas
                    mTotalDiasPagados -= (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)) 'resta ausentismo otras nominas

                    ' With Aplica_Dev_ISR and a negative IMP1, the negated IMP1 goes to 800 and
                    ' 51A becomes the credit prorated by paid days and negated; e.g. CRED 300, a
                    ' 30-day month and 25 paid days give 51A = -250.
                    If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = (.Item("CRED").Total / mDiasPeriodo) * mTotalDiasPagados * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                        ' Without Aplica_Dev_ISR, a negative month-end IMP1 zeroes the tax, credit
                        ' and both net concepts.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                End If

                '--Verifica si estan capturados
                If .Item("51").Capturado Then
                    ' A captured 51 first clears 51A; if Cap1 to Cap3 are all zero, 51 keeps its
                    ' computed Total.
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' This check runs after the 51 one, so when both are captured 51A wins and 51 ends
                ' at 0.
                If .Item("51A").Capturado Then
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
            ' The message includes the worker's Clave so the failing record can be identified.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month income by adding the daily wage for the remaining periods of the month to
    ''' current and accumulated income, takes the month tax and credit minus what was already
    ''' recorded, and prorates the net by days at month end.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
            With mPERIODO
            With mANUALES
            With mCONCEPTOS

                ' Periods left in the month including the current one; e.g. 4 sequences at
                ' sequence 2 leave 3.
                Dim mSecuenciaMes As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                ' Day totals are converted to Integer here, so fractional days are rounded by the
                ' implicit conversion.
                Dim mDiasActual As Integer = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                Dim mDiasAcumulados As Integer = mDiasActual + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                ' Keeps the count at least 1 when SecuenciaActual runs past SecuenciasMes.
                If mSecuenciaMes <= 0 Then mSecuenciaMes = 1 'protege la division entre cero

                ' For any TipoNomina other than "6", the actual day count is replaced by a fixed 7
                ' for category "SEMANAL" or 15 for any other category; this compares the whole
                ' category text.
                If mPERIODO.TipoNomina.ToString.Trim <> "6" Then 'SI NO ES DESARROLLO LOS DIAS DE UN SOLO PERIODO 
                    mDiasActual = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                End If

                ' Days of the future periods: none at month end, else remaining periods times
                ' period days minus the current one; e.g. 3 × 7 − 7 = 14.
                Dim mDiasAcumuladosImpuesto As Integer = IIf(mPERIODO.IsMesFin, 0, mSecuenciaMes * mDiasActual)
                If mDiasAcumuladosImpuesto > 0 Then
                    mDiasAcumuladosImpuesto = mDiasAcumuladosImpuesto - mDiasActual
                End If

                ' Month length estimated from the sequence count; e.g. 4 weekly periods give 28,
                ' which becomes the month-end proration divisor.
                Dim mDiasEstimanesMes As Integer = mPERIODO.SecuenciasMes * IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)

                Dim mPercepcion As Double
                'En lol siguientes renglones lo capturado se paga completo
                '******
                If .Item("PGR1").Capturado Then
                    ' A captured PGR1 becomes the entire base, with no accumulation or projection
                    ' added.
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mPercepcion = .Item("PGR1").Total
                Else
                    ' E.g. current 3500, accumulated 3500 and daily wage 500 for 14 future days
                    ' give a base of 14000.
                    mPercepcion = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * mDiasAcumuladosImpuesto)
                End If
                '******

                If .Item("PGR1").Total > 0 Then   'porcec
                    ' The rows are chosen by the projected base, so the bracket reflects the whole
                    ' month rather than one period.
                    Dim mTabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercepcion)
                    Dim mTabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercepcion)
                    Dim mTabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercepcion)

                    ' When IMP1 is not captured, the month tax minus the IMP1 already accumulated
                    ' this month becomes this payroll's share.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        Dim Excedente As Double
                        Dim LimiteInferior As Double
                        Dim CuotaFija As Double
                        Dim ImpuestoSinDias As Double
                        '------------------------------------------------------
                        LimiteInferior = mTabla113.LimiteInferior
                        CuotaFija = mTabla113.CuotaFija
                        Excedente = mTabla113.Excedente / 100

                        ImpuestoSinDias = ((mPercepcion - LimiteInferior) * Excedente) + CuotaFija
                        .Item("IMP1").Total = ImpuestoSinDias - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    ' When CRED is not captured, its value is the table credit minus the credit
                    ' already accumulated, with no day scaling.
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        Dim CreditoSinDias As Double
                        CreditoSinDias = mTabla115.CuotaFija
                        '------------------------------------------------------
                        .Item("CRED").Total = CreditoSinDias - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                Else
                    ' Non-positive PGR1 clears tax, credit and SUBS, so the net is zero and
                    ' neither 51 nor 51A is written below.
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                Dim mImpuestoNeto As Double
                mImpuestoNeto = .Item("IMP1").Total - .Item("CRED").Total

                If mImpuestoNeto > 0 Then
                    ' Outside month end, accumulated 51A is subtracted from the net. At month end
                    ' the result is prorated; e.g. net 2000, no accumulated 51A, 28 estimated days
                    ' and 26 worked days give 2000 / 28 × 26 ≈ 1857.14.
                    If Not mPERIODO.IsMesFin Then
                        .Item("51").Total = mImpuestoNeto - mANUALES.Item("51A").AcumuladoMensual
                    Else
                        .Item("51").Total = ((mImpuestoNeto - mANUALES.Item("51A").AcumuladoMensual) / mDiasEstimanesMes) * (mDiasAcumulados - .Item("DAUS").Total)
                    End If
                    .Item("51A").Total = 0
                ElseIf mImpuestoNeto < 0 Then
                    If Not mPERIODO.IsMesFin Then
                        ' For non-"6" payroll types the whole negative net is kept; for type "6"
                        ' it is reduced by the absences relative to the actual days of this
                        ' payroll.
                        If mPERIODO.TipoNomina.ToString.Trim <> "6" Then 'SI NO ES DESARROLLO
                            .Item("51A").Total = mImpuestoNeto 'DE UN SOLO PERIODO (SOLO ES DIVIDE AIMPUESTO NETO ENTRE 7 0 15
                        Else
                            .Item("51A").Total = (mImpuestoNeto / mDiasActual) * (mDiasActual - .Item("DAUS").Total)
                        End If
                    Else
                        .Item("51A").Total = (mImpuestoNeto / mDiasEstimanesMes) * (mDiasAcumulados - .Item("DAUS").Total)
                    End If
                    .Item("51").Total = 0
                End If

                ' Here the captured value is applied before clearing 51A; as in the other methods,
                ' 51A is checked last and prevails when both are captured.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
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
    ''' Passes the worker, period, both collections and Operacion to CalculaISRNominaIncisoCMixto,
    ''' which performs the calculation; errors are shown with this method's name.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String) As Object
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects this payroll's income alone to DiasProyecta days, takes table tax and credit on it,
    ''' scales both back to the current days and nets them into 51 or 51A. No month accumulations
    ''' are used.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
            With mPERIODO
            With mANUALES
            With mCONCEPTOS
                '----------------------------------------------
                Dim mDIAS_PROYECTAR As Double = gPARAMS02.DiasProyecta

                '****************************************
                Dim D_ACTUAL As Double = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total
                ' Current days here cover six day concepts minus absences only; DIASX and DINCAP
                ' are not counted, unlike d_51_ISPT_.
                D_ACTUAL -= .Item("DAUS").Total

                ' Only positive PGR1 is required; zero or negative current days still enter this
                ' branch and produce a base of 0.
                If .Item("PGR1").Total > 0 Then  'porcent

                    ' E.g. PGR1 7000 over 7 days with DiasProyecta 30.4 projects to 30400.
                    Dim mImporteReal As Double = IIf(D_ACTUAL > 0, (.Item("PGR1").Total / D_ACTUAL) * mDIAS_PROYECTAR, 0)

                    '******
                    If .Item("PGR1").Cap1 <> 0 Then
                        ' A captured PGR1 replaces the projected base, yet the tax below is still
                        ' scaled by current days.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mImporteReal = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mImporteReal = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mImporteReal = .Item("PGR1").Total
                    End If
                    '******

                    Dim mCargaImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mImporteReal)
                    Dim mCargaSubsidios As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mImporteReal)
                    Dim mCargaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mImporteReal)
                    Dim Excedente As Double
                    Dim LimiteInferior As Double
                    Dim CuotaFija As Double
                    Dim ImpuestoSinDias As Double
                    '------------------------------------------------------
                    LimiteInferior = mCargaImpuestos.LimiteInferior
                    CuotaFija = mCargaImpuestos.CuotaFija
                    Excedente = mCargaImpuestos.Excedente / 100
                    '------------------------------------------------------
                    ImpuestoSinDias = (mImporteReal - LimiteInferior) * Excedente + CuotaFija

                    ' The scaling always applies here; e.g. a tax of 3000 over 30.4 days with 7
                    ' current days gives about 690.79.
                    ImpuestoSinDias = (ImpuestoSinDias / mDIAS_PROYECTAR) * D_ACTUAL
                    .Item("IMP1").Total = ImpuestoSinDias
                    ' The first non-zero captured value wins; when all three are zero the scaled
                    ' tax stays.
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If

                    End If

                    .Item("SUBS").Total = 0

                    Dim CreditoSinDias As Double
                    CreditoSinDias = mCargaCredito.CuotaFija
                    ' The credit fee is scaled like the tax; e.g. 300 / 30.4 × 7 ≈ 69.08.
                    CreditoSinDias = (CreditoSinDias / mDIAS_PROYECTAR) * D_ACTUAL
                    .Item("CRED").Total = CreditoSinDias
                    ' The credit override checks the captured values directly, without the
                    ' Capturado flag.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                Else 'si tiene prima
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                Dim TOTAL51 As Double
                ' SUBS is set to zero in both branches above, so this net equals IMP1 minus CRED.
                TOTAL51 = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                If TOTAL51 > 0 Then

                    .Item("51").Total = TOTAL51
                    .Item("51A").Total = 0
                ElseIf TOTAL51 < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = TOTAL51

                End If

                '--Verifica si estan capturados
                If .Item("51").Capturado Then
                    ' Clears 51A before taking the captured 51; a later captured 51A still
                    ' overrides this.
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' Evaluated last, so a captured 51A always leaves 51 at zero.
                If .Item("51A").Capturado Then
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
            ' The worker's Clave in the message identifies which record failed.
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


End Class
