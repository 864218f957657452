' Computes payroll withholding and contribution amounts for one worker and one period by reading
' and writing entries of a concepts collection keyed by strings such as "51B", "51C" or "52". Most
' methods share one pattern: when an entry is marked Capturado, a manually captured Cap1
' (sometimes Cap2 or Cap3) value becomes its Total; otherwise Total is derived from other entries,
' CLS_IMPUESTOS tax calculations, global parameters in gPARAMS02 or a contribution-rate table.
' Several methods read Totals that another method writes (51F reads 51J; d_51D_ISR_AJUSTE_ANUAL_
' reads the 51D state that d_51D_AjusteAnualIspt resets), so the calling order decides what each
' one sees. Each method catches its own exceptions and shows them in a message box, leaving any
' Totals assigned before the failure in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CALCULO.FUNC_CALCULOS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS


    Partial Public Class CLS_CRYSTAL_SYMERIO_518

        Implements I_FORMULARIO


        ''' <summary>
        ''' Builds 51B from the excess that concepts 30, 21 and 29 add to the ISPT of a 30-day
        ''' salary, counting only concepts whose Reglamento is 86. For each one, the concept's
        ''' amount is spread over a month (amount / 365 * 30) and added to the monthly salary. The
        ''' ISPT increase over the salary-only ISPT is divided by that monthly excess to get a rate
        ''' per peso, and the rate is applied to the whole concept amount. The three adjustments are
        ''' summed into 51B.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim Formula51 As Double
            Dim Formula21 As Double
            Dim Formula29 As Double
            Dim DiasImpuestos As Integer
            Dim SueldoMensual As Double
            Dim ExcedenteBruto As Double
            Dim BaseGravable As Double
            Dim ExcedentePasivo As Double
            Dim ExcedentePasivoTotal As Double
            Dim AJUSTE30 As Double
            Dim AJUSTE21 As Double
            Dim AJUSTE29 As Double

            Dim IMP30 As New CLS_IMPUESTOS
            Dim IMP21 As New CLS_IMPUESTOS
            Dim IMP29 As New CLS_IMPUESTOS

            Try

                CONCEPTOS = mCONCEPTOS

                AJUSTE29 = 0
                AJUSTE30 = 0
                AJUSTE21 = 0

                ' The month is fixed at 30 days here, whatever the calendar month, unlike
                ' d_51xx_REGLAMENTO_79_, which uses the real number of days.
                DiasImpuestos = 30

                SueldoMensual = mTRABAJADOR.SueldoDiario * DiasImpuestos
                ' IMP30 holds the ISPT on salary alone. Every adjustment below subtracts
                ' IMP30.ISPT as its baseline, so this calculation must run before them.
                IMP30.CalculoReglamento113SinSubsEmp_(SueldoMensual)

                If CONCEPTOS.Item("30").Reglamento = 86 Then

                    ' A captured 51B skips the derivation for concept 30. The final step below
                    ' also replaces 51B.Total with Cap1 in that case, so the other two adjustments
                    ' do not reach the total.
                    If CONCEPTOS.Item("51B").Capturado Then
                        AJUSTE30 = CONCEPTOS.Item("51B").Cap1
                    Else
                        ' Example: SueldoDiario 500 gives SueldoMensual 15000; concept 30 Total
                        ' 7300 with EX30 Total 0 gives Formula51 7300 and ExcedenteBruto
                        ' 7300/365*30 = 600, so the base is 15600; if ISPT rises by 120, the rate
                        ' is 120/600 = 0.2 and AJUSTE30 = 7300*0.2 = 1460.
                        Formula51 = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("EX30").Total
                        ExcedenteBruto = Formula51 / 365 * DiasImpuestos
                        BaseGravable = SueldoMensual + ExcedenteBruto
                        IMP29.CalculoReglamento113SinSubsEmp_(BaseGravable)
                        ExcedentePasivoTotal = IMP29.ISPT - IMP30.ISPT
                        ' Guards the division: a zero monthly excess, for example when the taxable
                        ' amount nets to zero, yields a zero adjustment instead of dividing by
                        ' zero.
                        If ExcedenteBruto <> 0 Then
                            ExcedentePasivo = ExcedentePasivoTotal / ExcedenteBruto
                            AJUSTE30 = Formula51 * ExcedentePasivo
                        Else
                            AJUSTE30 = 0
                        End If

                        ' When 890Z or 590Z is captured and either holds a nonzero Cap1, the
                        ' concept 30 adjustment is dropped, while those of 21 and 29 still count.
                        If (CONCEPTOS.Item("890Z").Capturado Or CONCEPTOS.Item("590Z").Capturado) And (CONCEPTOS.Item("890Z").Cap1 <> 0 Or CONCEPTOS.Item("590Z").Cap1 <> 0) Then
                            AJUSTE30 = 0
                        End If

                    End If
                Else
                    AJUSTE30 = 0
                End If

                If CONCEPTOS.Item("21").Reglamento = 86 Then
                    ' Same derivation as for concept 30, with the exempt amount EX21 subtracted
                    ' first.
                    Formula21 = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("EX21").Total
                    ExcedenteBruto = Formula21 / 365 * DiasImpuestos
                    BaseGravable = SueldoMensual + ExcedenteBruto
                    IMP21.CalculoReglamento113SinSubsEmp_(BaseGravable)
                    ExcedentePasivoTotal = IMP21.ISPT - IMP30.ISPT
                    If ExcedenteBruto <> 0 Then
                        ExcedentePasivo = ExcedentePasivoTotal / ExcedenteBruto
                        AJUSTE21 = Formula21 * ExcedentePasivo
                    Else
                        AJUSTE21 = 0
                    End If

                Else
                    AJUSTE21 = 0
                End If


                If CONCEPTOS.Item("29").Reglamento = 86 Then
                    ' Unlike 30 and 21, the whole Total of concept 29 is used, with no exempt
                    ' amount subtracted.
                    Formula29 = CONCEPTOS.Item("29").Total
                    ExcedenteBruto = Formula29 / 365 * DiasImpuestos
                    BaseGravable = SueldoMensual + ExcedenteBruto
                    IMP21.CalculoReglamento113SinSubsEmp_(BaseGravable)
                    ExcedentePasivoTotal = IMP21.ISPT - IMP30.ISPT
                    If ExcedenteBruto <> 0 Then
                        ExcedentePasivo = ExcedentePasivoTotal / ExcedenteBruto
                        AJUSTE29 = Formula29 * ExcedentePasivo
                    Else
                        AJUSTE29 = 0
                    End If

                Else
                    AJUSTE29 = 0
                End If

                ' Captured Cap1 wins outright. Otherwise the three adjustments are summed and
                ' floored at zero, so a negative sum never becomes a negative 51B; for example,
                ' 1460 + (-200) + 0 gives 1260, while -300 + 100 gives 0.
                If CONCEPTOS.Item("51B").Capturado Then
                    CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap1
                Else
                    CONCEPTOS.Item("51B").Total = AJUSTE30 + AJUSTE21 + AJUSTE29
                    If CONCEPTOS.Item("51B").Total < 0 Then CONCEPTOS.Item("51B").Total = 0
                End If


                ' In periods flagged IsEspecial but not IsEspecial2, the totals of 51A, 51, IMP1
                ' and CRED are cleared, while the 51B just computed is kept.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    CONCEPTOS.Item("51A").Total = 0
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("IMP1").Total = 0
                    CONCEPTOS.Item("CRED").Total = 0
                End If


            Catch ex As Exception
                MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets 51C from captured values in priority Cap1, Cap2, Cap3, or else derives it from the
        ''' PGR3 total scaled by the ISPT-to-salary ratio of a monthly salary that uses the real
        ''' days of the period's starting month. mTRABAJADOR.SueldoDiario and mPERIODO.FechaInicial
        ''' are the only worker and period inputs.
        ''' </summary>
        Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try

                Dim DiasDelMes As Integer

                Dim saldoCredito As Double
                Dim pagoISPT As Double
                Dim saldo As Double
                Dim salarioMensual As Double

                Dim IMP30 As New CLS_IMPUESTOS


                With mCONCEPTOS.Item("51C")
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

                        ' Uses the calendar length of the month containing FechaInicial, for
                        ' example 28, 29, 30 or 31, rather than a fixed 30.
                        DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        salarioMensual = mTRABAJADOR.SueldoDiario * DiasDelMes
                        IMP30.CalculoReglamento113SinSubsEmp_(salarioMensual)
                        pagoISPT = IMP30.ISPT
                        saldoCredito = mCONCEPTOS.Item("PGR3").Total

                        ' Example: SueldoDiario 500 in a 30-day month gives 15000; if ISPT is 1500
                        ' the ratio is 0.1, so a PGR3 Total of 2000 gives 51C = 200, and a PGR3 of
                        ' -2000 gives -200, which is handled below.
                        saldo = saldoCredito * (pagoISPT / salarioMensual)
                        ' A negative result is moved, with its sign flipped, into concept 800 and
                        ' 51C is set to zero. Concept 800 is written only in this branch, so a
                        ' positive result leaves it as it was.
                        If saldo < 0 Then
                            mCONCEPTOS.Item("800").Total = saldo * -1
                            .Total = 0
                        Else
                            .Total = saldo
                        End If

                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Moves a captured 51D amount into 890Z when it is negative (sign flipped, so -350 becomes
        ''' 350) or into 590Z when it is positive. It then resets every 51D field, so the amount
        ''' lives only in 890Z or 590Z. An uncaptured 51D leaves everything unchanged.
        ''' </summary>
        Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.Item("51D")

                    If .Capturado Then

                        If .Cap1 <> 0 Then
                            If .Cap1 < 0 Then
                                mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                            ElseIf .Cap1 > 0 Then
                                mCONCEPTOS.Item("590Z").Total = .Cap1
                            End If


                        End If

                        ' Clearing Capturado and Cap1 means a second call, or a later
                        ' d_51D_ISR_AJUSTE_ANUAL_, finds nothing captured and leaves 51D.Total at
                        ' zero.
                        mCONCEPTOS.Item("51D").Cap1 = 0
                        mCONCEPTOS.Item("51D").Cap2 = 0
                        mCONCEPTOS.Item("51D").Cap3 = 0
                        mCONCEPTOS.Item("51D").Total = 0
                        mCONCEPTOS.Item("51D").Exento = 0
                        mCONCEPTOS.Item("51D").Capturado = False


                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Takes the first nonzero of Cap1, Cap2 and Cap3 of 51B as its Total, without checking
        ''' Capturado. When all three are zero, Total keeps whatever an earlier method, such as
        ''' d_51x_REGLAMENTO_86_, put there.
        ''' </summary>
        Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                With mC

                    If .Item("51B").Cap1 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap1
                    ElseIf .Item("51B").Cap2 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap2
                    ElseIf .Item("51B").Cap3 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap3
                    End If


                End With
            Catch ex As Exception
                MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets 51C from a captured Cap1 (zero when Cap1 is zero; Cap2 and Cap3 are ignored here).
        ''' Otherwise it collects this period's discount from the worker's outstanding 51C balances
        ''' in mSALDOS. Total is accumulated with +=, so any Total already present is added to
        ''' rather than replaced.
        ''' </summary>
        Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                Dim saldoCant As Double
                Dim oP As CLS_SALDOS

                If mCONCEPTOS.Item("51C").Capturado Then
                    If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                        mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                    Else
                        mCONCEPTOS.Item("51C").Total = 0
                    End If
                Else


                    ' With no balances collection the non-captured 51C keeps its current Total.
                    If Not mSALDOS Is Nothing Then
                        'recorrer el auxiliar de saldos y obtener la suma total del devengado
                        For Each oP In mSALDOS
                            If oP.ClaveConcepto = "51C" Then
                                saldoCant = (oP.Saldo - oP.Descuento)
                                ' Each matching balance adds its Descuento when the balance
                                ' exceeds it, or else the remaining Saldo: Saldo 1000 with
                                ' Descuento 300 adds 300 and leaves 700; Saldo 200 with Descuento
                                ' 300 adds 200 and leaves 0. With several 51C records, the
                                ' concept's Saldo ends with the leftover of the last one.
                                mCONCEPTOS.Item("51C").Total += IIf(saldoCant > 0, oP.Descuento, oP.Saldo)
                                mCONCEPTOS.Item("51C").Saldo = IIf(saldoCant > 0, saldoCant, 0)
                            End If

                        Next

                    End If

                End If

            Catch ex As Exception

                MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same first-nonzero rule as d_51B_AJUSTE_ISPT_, applied to 51E: Cap1, then Cap2, then
        ''' Cap3, regardless of Capturado, and Total is left unchanged when all three are zero.
        ''' </summary>
        Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try


                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


                With mC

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


        ''' <summary>
        ''' A captured 51B takes Cap1 as its Total; a non-captured one keeps its current Total.
        ''' Exento and Gravado are zeroed in either case, so this concept carries no exempt or
        ''' taxable split.
        ''' </summary>
        Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS
                    If .Item("51B").Capturado Then .Item("51B").Total = .Item("51B").Cap1
                    .Item("51B").Exento = 0
                    .Item("51B").Gravado = 0
                End With

            Catch ex As Exception
                MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same captured-Cap1 rule for 51C. d_51C_AJUSTE_CREDITO_ also writes 51C.Total, so
        ''' whichever runs later decides a captured value; both use Cap1.
        ''' </summary>
        Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS
                    If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1
                    .Item("51C").Exento = 0
                    .Item("51C").Gravado = 0
                End With

            Catch ex As Exception
                MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Same captured-Cap1 rule for 51D. If d_51D_AjusteAnualIspt ran first, Capturado is
        ''' already False and 51D.Total is zero, so nothing is taken from Cap1 here.
        ''' </summary>
        Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS
                    If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1
                    .Item("51D").Exento = 0
                    .Item("51D").Gravado = 0
                End With

            Catch ex As Exception
                MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same captured-Cap1 rule for 51E, with Exento and Gravado zeroed. A non-captured 51E
        ''' keeps the Total that d_51E_ComplementoSubsidioEmpleo may have set.
        ''' </summary>
        Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS
                    If .Item("51E").Capturado Then .Item("51E").Total = .Item("51E").Cap1
                    .Item("51E").Exento = 0
                    .Item("51E").Gravado = 0
                End With

            Catch ex As Exception
                MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
            End Try

        End Function


        ''' <summary>
        ''' 51G is 10 percent of the 01A total, with no check of Capturado; for example, 01A 5000
        ''' gives 51G 500. Inside the nested With blocks, .Item resolves to the innermost block,
        ''' mCONCEPTOS.
        ''' </summary>
        Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                With mTRABAJADOR

                    With mCONCEPTOS
                        Dim PER As Double

                        Dim Factor As Double = .Item("01A").Total

                        PER = Factor * 0.1 'ISR HONORARIOS -  Honorarios Retencion

                        .Item("51G").Total = PER

                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Same captured-Cap1 rule for 51H, with Exento and Gravado zeroed and a non-captured Total
        ''' left as it was.
        ''' </summary>
        Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS
                    If .Item("51H").Capturado Then .Item("51H").Total = .Item("51H").Cap1
                    .Item("51H").Exento = 0
                    .Item("51H").Gravado = 0
                End With

            Catch ex As Exception
                MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same captured-Cap1 rule for 51I, with Exento and Gravado zeroed and a non-captured Total
        ''' left as it was.
        ''' </summary>
        Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS
                    If .Item("51I").Capturado Then .Item("51I").Total = .Item("51I").Cap1
                    .Item("51I").Exento = 0
                    .Item("51I").Gravado = 0
                End With

            Catch ex As Exception
                MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Unless captured, 51J is 16 percent of 01A stored as a negative amount: 01A 5000 gives
        ''' -800. Its Exento and Gravado are zeroed either way.
        ''' </summary>
        Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS
                    If .Item("51J").Capturado Then
                        .Item("51J").Total = .Item("51J").Cap1
                    Else
                        .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                    End If

                    .Item("51J").Exento = 0
                    .Item("51J").Gravado = 0
                End With

            Catch ex As Exception
                MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Unless captured, 51F is two thirds of 51J with the sign flipped: a 51J of -800 gives
        ''' 533.33. It reads the 51J total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first.
        ''' </summary>
        Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS
                    If .Item("51F").Capturado Then
                        .Item("51F").Total = .Item("51F").Cap1
                    Else
                        .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                    End If

                    .Item("51F").Exento = 0
                    .Item("51F").Gravado = 0
                End With

            Catch ex As Exception
                MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Computes contribution 52 and its worker share 52A from the worker's integrated salary
        ''' (SueldoIntegrado), the period's contribution days and the most recent row of the
        ''' dbPORCIMSS rate table. A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, and
        ''' only Cap1 is also added to DNOM.
        ''' </summary>
        Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)

            Try

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mP As CLS_PERIODO = mPERIODO
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim ROWSTMP() As DataRow
                Dim ROW As DataRow
                Dim ds_pat As Double
                Dim ks_pat As Double
                Dim rc_pat As Double
                Dim r_trab As Double
                Dim D_IMSS_TIPO As String
                Dim D_IMSS_CRPT As Double
                Dim D_IMSS_IVT As Double

                Dim D_IMSS_CVT As Double
                Dim D_IMSS_CVST As Integer
                Dim D_IMSS_IVST As Integer
                Dim ds_pat_uma As Double
                Dim rc_pat_uma As Double

                Dim DIAS_PAGO As Integer
                Dim DIAS_MES As Integer
                Dim CAMPO As Integer
                Dim DCOT As Integer
                Dim DCOT_FINAL As Integer
                Dim DIGSS As Integer

                Dim parcial1 As Integer
                Dim parcial2 As Integer
                Dim parcial3 As Integer
                Dim total1 As Integer
                Dim total2 As Integer

                Dim oUma As Double
                Dim jBimestre As Integer


                Dim SUMA_FALTAS_AUSENTISMO As Integer


                ' The reference daily amount is UMA_Diario when concept 52 has AplicaUma "SI",
                ' otherwise SalarioMinimoDf. It sets the three-times threshold and the caps
                ' applied below.
                oUma = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", (gPARAMS02.UMA_Diario), gPARAMS02.SalarioMinimoDf)

                Dim oSM As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", (gPARAMS02.UMA_Diario), gPARAMS02.SalarioMinimoDf)


                ' Calendar length of the period's starting month; the extra-day rule below looks
                ' for 31.
                DIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                DCOT = mANUALES.Item("DAUS").AcumuladoMensual

                DCOT = DCOT - (ANUALES.Item("DINCAP").AcumuladoMensual + ANUALES.Item("DIASM").AcumuladoMensual + ANUALES.Item("DIAST").AcumuladoMensual)

                If SUMA_FALTAS_AUSENTISMO >= 7 Then
                    DCOT = DCOT - 7
                Else
                    DCOT = 0
                End If

                ' Absence days for this period: DAUS minus the DINCAP, DIASM and DIAST counts. For
                ' example, DAUS 3 and DINCAP 2 give 1.
                DCOT_FINAL = mCONCEPTOS.Item("DAUS").Total
                DCOT_FINAL = DCOT_FINAL - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)


                Dim DCOT_TOTAL As Integer = DCOT + DCOT_FINAL
                DCOT_TOTAL = IIf(DCOT_TOTAL < 0, 0, DCOT_TOTAL)

                ' DIGSS, the sum of DVIG and DPEND, is the day count that every contribution part
                ' below is multiplied by, after deductions.
                DIGSS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total

                Dim AJUSTES_AFECTA_IMSS As Integer = 0

                ' One extra contribution day is added in a 31-day month, when the period category
                ' starts with Q or M, the period IsMesFin, the worker's CategoriaFactor is "C",
                ' PagoConfianza is set and operacion is "N". If any condition fails, no day is
                ' added.
                If DIAS_MES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mT.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then

                    AJUSTES_AFECTA_IMSS = 1

                End If


                With mCONCEPTOS.Item("52")

                    DIGSS = DIGSS + AJUSTES_AFECTA_IMSS


                    ' Employer-part days are DIGSS minus DINCAP, DIASM and DIAST; the worker-part
                    ' days in total1 and total2 also subtract DCOT_FINAL. Example: DIGSS 15 plus 1
                    ' extra day is 16; with DINCAP 2 this gives 14, and with DCOT_FINAL 1 it gives
                    ' 13.
                    parcial1 = DIGSS - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)
                    parcial2 = DIGSS - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)
                    parcial3 = DIGSS - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)

                    total1 = DIGSS - DCOT_FINAL - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)
                    total2 = DIGSS - DCOT_FINAL - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)


                    ' Negative day counts are clamped to zero, so their parts contribute nothing
                    ' instead of a negative amount.
                    If parcial1 < 0 Then parcial1 = 0
                    If parcial2 < 0 Then parcial2 = 0
                    If parcial3 < 0 Then parcial3 = 0
                    If total1 < 0 Then total1 = 0
                    If total2 < 0 Then total2 = 0

                    If (.Capturado) Then

                        If .Cap1 <> 0 Then

                            .Total = .Cap1
                            mCONCEPTOS.Item("DNOM").Total += .Cap1

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If

                    Else

                        ' Workers earning less than SalarioMinimoDf times 1.0452 a day get a 52 of
                        ' zero, and 52A is not written for them. This threshold uses
                        ' SalarioMinimoDf even when AplicaUma selects UMA_Diario.
                        If mT.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                            .Total = 0
                        Else

                            Dim Dias_Aguinaldo As Double = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total) + mCONCEPTOS.Item("30").Total
                            Dim Dias_Aguinaldo_2 As Double = Dias_Aguinaldo / 365

                            Dim Ingreso_Diario As Double = ((mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total)) / DIGSS
                            Dim SDI As Double = mT.SueldoIntegrado

                            ' The rate row is the one with the latest FECHA not after the current
                            ' moment. If the table has no such row, every rate stays zero, and so
                            ' does each part.
                            ROWSTMP = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                            If ROWSTMP.Length > 0 Then
                                ROW = ROWSTMP(0)

                                ' A null column counts as a zero rate or a zero cap. CVST and IVST
                                ' are stored as Integer multipliers of oUma.
                                ds_pat = IIf(Not IsDBNull(ROW.Item("cpt")), ROW.Item("cpt"), 0)
                                ks_pat = IIf(Not IsDBNull(ROW.Item("pdt")), ROW.Item("pdt"), 0)
                                rc_pat = IIf(Not IsDBNull(ROW.Item("crpt")), ROW.Item("crpt"), 0)
                                D_IMSS_IVT = IIf(Not IsDBNull(ROW.Item("ivt")), ROW.Item("ivt"), 0)
                                D_IMSS_CVT = IIf(Not IsDBNull(ROW.Item("cvt")), ROW.Item("cvt"), 0)
                                D_IMSS_CVST = IIf(Not IsDBNull(ROW.Item("cvst")), ROW.Item("cvst"), 0)
                                D_IMSS_IVST = IIf(Not IsDBNull(ROW.Item("ivst")), ROW.Item("ivst"), 0)
                            End If


                            ' This employer part applies only to the SDI above three times oUma.
                            ' For example, SDI 400, oUma 100, rate 1.1 and 14 days give
                            ' (400-300)*0.011*14 = 15.4; an SDI under 300 gives a negative value,
                            ' which is clamped to zero.
                            ds_pat_uma = (SDI - (oUma * 3)) * (ds_pat / 100) * parcial1
                            If ds_pat_uma < 0 Then ds_pat_uma = 0

                            ' ks_pat is reused: on entry it holds the percentage from the table,
                            ' and after this line it holds the amount.
                            ks_pat = SDI * (ks_pat / 100) * parcial2
                            rc_pat_uma = SDI * (rc_pat / 100) * parcial3

                            ' The worker part uses a salary base capped at IVST times oUma. With
                            ' IVST 25 and oUma 100, any SDI at or above 2500 is charged as 2500.
                            If mT.SueldoIntegrado >= D_IMSS_IVST * oUma Then
                                r_trab = oUma * D_IMSS_IVST * (D_IMSS_IVT / 100) * total1
                            Else
                                r_trab = mT.SueldoIntegrado * (D_IMSS_IVT / 100) * total1
                            End If


                            ' The same capped-base rule, with CVST as the cap and CVT as the
                            ' percentage.
                            If mT.SueldoIntegrado >= D_IMSS_CVST * oUma Then
                                D_IMSS_CRPT = oUma * D_IMSS_CVST * (D_IMSS_CVT / 100) * total2
                            Else

                                D_IMSS_CRPT = mT.SueldoIntegrado * (D_IMSS_CVT / 100) * total2

                            End If

                            If ds_pat_uma < 0 Then ds_pat_uma = 0

                            ' 52 is the sum of the three employer parts and the two worker parts,
                            ' while 52A keeps only the two worker parts.
                            mCONCEPTOS.Item("52").Total = (ds_pat_uma + ks_pat + rc_pat_uma + r_trab + D_IMSS_CRPT)

                            'Solo para incapacidad
                            'pagado por el IMSS
                            mCONCEPTOS.Item("52A").Total = (r_trab + D_IMSS_CRPT)


                        End If


                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_52_IMSS_ : " & ex.Message)
            End Try

        End Function

    End Class

End Namespace
