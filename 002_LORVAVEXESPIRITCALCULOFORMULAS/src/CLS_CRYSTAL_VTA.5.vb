' Computes withholding-tax, subsidy, credit and fee-tax concepts for one worker and period by
' reading and rewriting entries of a shared concept collection addressed by code. Each routine
' takes totals from other concepts (pay, exempt parts, fees) or from balance records and writes
' the Total, and sometimes Saldo, Exento and Gravado, of its target concept. Amounts typed in by
' hand in Cap1, Cap2 or Cap3 usually replace the computed figure, so a captured value outranks the
' formula. Some routines depend on others having run first: d_51F_IVA_RETENIDO_ reads the total
' written by d_51J_IVA_CAUSADO_HONORARIOS_, and d_51x_REGLAMENTO_86_ may zero totals that
' d_51_ISPT_SA_ writes. Every routine catches its own exceptions and shows them in a message box,
' so the run continues with whatever totals were already set.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient


Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Works out tax, employment subsidy, credit and the net amount to withhold for the period. The
    ''' period pay is projected to a month, looked up in three tax tables, and the result is scaled
    ''' back to the period's length. The net result goes to 51 when positive, or to 51A when zero or
    ''' negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mKTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mK As CLS_PERIODO = mPERIODO
            Dim ValDiasProyecta As Double

            ValDiasProyecta = gPARAMS02.DiasProyecta

            ValDiasProyecta = 30.4166

            Dim ValSuel30 As Double
            Dim ValPercep As Double
            Dim ValSueExent As Double
            Dim ValSueGrav As Double
            Dim ValSueGrav30 As Double
            Dim ValLimInf As Double
            Dim ValCuotaFija As Double
            Dim ValEcedente As Double
            Dim ValISPT As Double
            Dim ValSubsidio As Double
            Dim ValIsptReg As Double

            ' This is the divisor for every projection below. When it is zero the projection is
            ' taken as zero.
            ValSuel30 = ((mC("DNOM").Total) + (mC("DPEND").Total))
            ' Projects the period's taxable pay to a month: PGR1 = 1000 over DNOM + DPEND = 15
            ' gives 1000 / 15 * 30.4166 ≈ 2027.77.
            ValSueExent = mC("PGR1").Total / ValSuel30 * ValDiasProyecta

            ' PGR1 is replaced by the first nonzero captured amount even when the concept is not
            ' flagged as captured, and the monthly projection is redone from the replacement. If
            ' all three are zero, the computed total stands.
            If mC("PGR1").Cap1 <> 0 Then
                mC("PGR1").Total = mC("PGR1").Cap1
                ValSueExent = mC("PGR1").Total / ValSuel30 * ValDiasProyecta
            ElseIf mC("PGR1").Cap2 <> 0 Then
                mC("PGR1").Total = mC("PGR1").Cap2
                ValSueExent = mC("PGR1").Total / ValSuel30 * ValDiasProyecta
            ElseIf mC("PGR1").Cap3 <> 0 Then
                mC("PGR1").Total = mC("PGR1").Cap3
                ValSueExent = mC("PGR1").Total / ValSuel30 * ValDiasProyecta
            End If
            ' Double division by zero gives Infinity or NaN instead of raising an error, so the
            ' projection is reset here, after every division above has run.
            If ValSuel30 = 0 Then ValSueExent = 0

            ' All three tables are looked up with the same monthly projection. Table 113 supplies
            ' the tax bracket, table 114 the subsidy bracket and table 115 the credit amount.
            Dim mTABLA113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ValSueExent)
            Dim mTABLA114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ValSueExent)
            Dim mTABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ValSueExent)

            ValLimInf = mTABLA113.LimiteInferior
            ValCuotaFija = mTABLA113.CuotaFija
            ValPercep = mTABLA113.Excedente / 100
            ' Bracket tax: the excess over the lower limit times the marginal percentage, plus the
            ' fixed fee. With limit 1000, 10% and fee 50, a base of 2027.77 gives 1027.77 * 0.10 +
            ' 50 ≈ 152.78.
            ValISPT = (ValSueExent - ValLimInf) * ValPercep + ValCuotaFija

            ' Brings the monthly tax back to the period: 152.78 / 30.4166 * 15 ≈ 75.34.
            mC("IMP1").Total = (ValISPT / ValDiasProyecta) * ValSuel30


            ' Unlike PGR1, IMP1 takes a captured amount only when its Capturado flag is set.
            If mC("IMP1").Capturado Then
                If mC("IMP1").Cap1 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap1
                ElseIf mC("IMP1").Cap2 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap2
                ElseIf mC("IMP1").Cap3 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap3
                End If
            End If



            ValLimInf = mTABLA114.LimiteInferior
            ValCuotaFija = mTABLA114.CuotaFija
            ValEcedente = mTABLA114.Excedente / 100
            ' The subsidy reuses the marginal percentage from table 113 (ValPercep), scales it by
            ' table 114's percentage, adds table 114's fixed fee and applies the global subsidy
            ' factor.
            ValSubsidio = ((((ValSueExent - ValLimInf) * ValPercep) * ValEcedente) + ValCuotaFija) * gPARAMS02.FactorSubcidio

            mC("SUBS").Total = (ValSubsidio / ValDiasProyecta) * ValSuel30
            ' SUBN holds the part of that same table-114 amount that the subsidy factor leaves
            ' out, scaled to the period like SUBS.
            mC("SUBN").Total = ((((ValSueExent - ValLimInf) * ValPercep) * ValEcedente) + ValCuotaFija - ValSubsidio) / ValDiasProyecta * ValSuel30

            ValCuotaFija = mTABLA115.CuotaFija
            ' Only the fixed fee from table 115 is used. It is prorated to the period and then
            ' replaced by any nonzero captured amount, whether or not the concept is flagged as
            ' captured.
            mC("CRED").Total = (ValCuotaFija / ValDiasProyecta) * ValSuel30

            If mC("CRED").Cap1 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap1
            ElseIf mC("CRED").Cap2 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap2
            ElseIf mC("CRED").Cap3 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap3
            End If

            'obtiene ISR A RETENER
            ValIsptReg = mC("IMP1").Total - (mC("SUBS").Total + mC("CRED").Total)

            'el cálculo se almacena en un concepto dependiendo si genera cargo o abono
            If ValIsptReg > 0 Then
                mC("51").Total = ValIsptReg
                mC("51A").Total = 0
            Else
                mC("51").Total = 0
                mC("51A").Total = ValIsptReg
            End If

            'Preserva valores capturados
            If mC("51").Capturado Then
                If mC("51").Cap1 <> 0 Then
                    mC("51").Total = mC("51").Cap1
                ElseIf mC("51").Cap2 <> 0 Then
                    mC("51").Total = mC("51").Cap2
                ElseIf mC("51").Cap3 <> 0 Then
                    mC("51").Total = mC("51").Cap3
                End If

            End If

            ' 51A takes a nonzero captured amount without checking its Capturado flag, while 51
            ' above checks the flag.
            If mC("51A").Cap1 <> 0 Then
                mC("51A").Total = mC("51A").Cap1
            ElseIf mC("51A").Cap2 <> 0 Then
                mC("51A").Total = mC("51A").Cap2
            ElseIf mC("51A").Cap3 <> 0 Then
                mC("51A").Total = mC("51A").Cap3
            End If

        Catch ex As Exception
            ' The worker's key is included in the message so the failing record can be identified.
            ' Totals assigned before the error are kept.
            MessageBox.Show("d_51_ISPT_SA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Taxes the taxable part of concepts 30, 21 and 29 when their regulation code is 86. Each
    ''' amount is spread over a year, the extra monthly tax that the amount causes is turned into a
    ''' rate, and that rate is applied to the whole amount. The sum goes to 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DifDias As Double
            Dim Isp51B As Double
            Dim Isp51C As Double
            Dim Isp51D As Double
            Dim mImpuesto_113 As New CLS_IMPUESTOS
            Dim mImpuesto_113_30 As New CLS_IMPUESTOS
            Dim mImpuesto_113_Dif As New CLS_IMPUESTOS
            Dim mImp_Dif As Double
            Dim mAperTrab_Dif As Double
            Dim mPercep_30 As Double
            Dim mAperTrab_30 As Double
            Dim mPercep_Dif As Double
            Dim mAperTrab_Dif_Dia As Double
            Dim DiasCoti As Integer
            Dim Suel30 As Double
            Isp51D = 0
            Isp51B = 0
            Isp51C = 0
            DiasCoti = 30

            ' The reference month is fixed at 30 days here, while d_51xx_REGLAMENTO_79_ uses the
            ' real length of the month.
            Suel30 = mTRABAJADOR.SueldoDiario * DiasCoti

            mImpuesto_113.CalculoReglamento113_(Suel30)

            If mC("30").Reglamento = 86 Then

                ' A captured 51B wins outright. Otherwise a captured 51D is used only when its
                ' Cap3 is 1; with any other Cap3 the amount for concept 30 stays 0 and is not
                ' computed.
                If mC("51B").Capturado = True Then
                    Isp51B = mC("51B").Cap1
                ElseIf mC("51D").Capturado = True Then
                    If mC("51D").Cap3 = 1 Then
                        Isp51B = mC("51D").Cap1
                    End If
                Else
                    ' Example: a taxable amount of 3650 gives 3650 / 365 * 30 = 300 a month. If
                    ' the tax on salary plus 300 is 30 more than the tax on salary alone, the rate
                    ' is 30 / 300 = 0.1 and the tax is 3650 * 0.1 = 365.
                    DifDias = mC("30").Total - mC("EX30").Total

                    mPercep_30 = DifDias / 365 * DiasCoti
                    mAperTrab_30 = Suel30 + mPercep_30
                    mImpuesto_113_30.CalculoReglamento113_(mAperTrab_30)
                    mImp_Dif = mImpuesto_113_30.ISPT - mImpuesto_113.ISPT
                    If mPercep_30 <> 0 Then
                        mAperTrab_Dif_Dia = mImp_Dif / mPercep_30
                        Isp51B = DifDias * mAperTrab_Dif_Dia
                    Else
                        Isp51B = 0
                    End If
                End If
            Else
                Isp51B = 0
            End If

            'Calculo de ISPT para 21
            If mC("21").Reglamento = 86 Then

                DifDias = mC("21").Total - mC("EX21").Total

                mPercep_Dif = DifDias / 365 * DiasCoti
                mAperTrab_Dif = Suel30 + mPercep_Dif
                mImpuesto_113_Dif.CalculoReglamento113_(mAperTrab_Dif)
                mImp_Dif = mImpuesto_113_Dif.ISPT - mImpuesto_113.ISPT
                If mPercep_Dif <> 0 Then
                    mAperTrab_Dif_Dia = mImp_Dif / mPercep_Dif
                    Isp51C = DifDias * mAperTrab_Dif_Dia
                Else
                    Isp51C = 0
                End If
            Else
                Isp51C = 0
            End If

            'Calculo de ISPT para 29
            If mC("29").Reglamento = 86 Then

                ' Concept 29 uses its full total, with no exempt part subtracted, unlike concepts
                ' 30 and 21.
                DifDias = mC("29").Total

                mPercep_Dif = DifDias / 365 * DiasCoti
                mAperTrab_Dif = Suel30 + mPercep_Dif
                mImpuesto_113_Dif.CalculoReglamento113_(mAperTrab_Dif)
                mImp_Dif = mImpuesto_113_Dif.ISPT - mImpuesto_113.ISPT
                If mPercep_Dif <> 0 Then
                    mAperTrab_Dif_Dia = mImp_Dif / mPercep_Dif
                    Isp51D = DifDias * mAperTrab_Dif_Dia
                Else
                    Isp51D = 0
                End If
            Else
                Isp51D = 0
            End If

            ' A captured 51B keeps Cap1 even when it is negative. A computed sum below zero is
            ' clamped to 0.
            If mC("51B").Capturado = True Then
                mC("51B").Total = mC("51B").Cap1
            Else
                mC("51B").Total = Isp51B + Isp51C + Isp51D
                If mC("51B").Total < 0 Then mC("51B").Total = 0
            End If


            ' For special periods that are not also of the second special kind, the regular tax,
            ' credit and withholding totals are cleared. The clearing only holds if nothing
            ' recalculates those concepts afterwards.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mC("51A").Total = 0
                mC("51").Total = 0

                mC("IMP1").Total = 0
                mC("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a captured amount or, when nothing is captured, by applying the worker's
    ''' effective monthly tax rate to the PGR3 total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim DiasCoti As Integer
            Dim mAperTrab_30 As Double
            Dim mPercep_30 As Double = 0
            Dim mImpuesto_113 As New CLS_IMPUESTOS
            Dim Isp51 As Double
            Dim ConPgr3 As Double
            Dim mC As CLS_CONCEPTO

            mC = mCONCEPTOS("51C")

            ' When 51C is captured but all three captured amounts are zero, the total is forced to
            ' 0 instead of being computed.
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then
                    mC.Total = mC.Cap1
                ElseIf mC.Cap2 <> 0 Then
                    mC.Total = mC.Cap2
                ElseIf mC.Cap3 <> 0 Then
                    mC.Total = mC.Cap3
                Else
                    mC.Total = 0
                End If
            Else

                ' The reference month is the actual month of the period's start date, so a period
                ' starting in February uses 28 or 29 days.
                DiasCoti = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                mAperTrab_30 = mTRABAJADOR.SueldoDiario * DiasCoti
                mImpuesto_113.CalculoReglamento113_(mAperTrab_30)

                ' A zero daily salary makes this divisor zero, so the rate stays at 0.
                If mAperTrab_30 <> 0 Then mPercep_30 = mImpuesto_113.ISPT / mAperTrab_30

                'SOLO PARA EL CASO REGLAMENTO 79

                ConPgr3 = mCONCEPTOS("PGR3").Total

                ' Example: a daily salary of 500 over 31 days gives 15500. If the tax on that is
                ' 2000, the rate is about 0.129, and a PGR3 of 10000 yields about 1290.32.
                Isp51 = ConPgr3 * mPercep_30

                'Obtener ISPT 51
                mC.Total = Isp51
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only on a captured 51D; an uncaptured 51D keeps its existing total.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mC As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mC.Capturado = True Then
                If mC.Cap3 = 0 Then
                    mC.Total = mC.Cap1
                Else
                    ' Cap3 works as a switch here. d_51x_REGLAMENTO_86_ reads the same field and,
                    ' when it is 1, moves 51D's Cap1 into 51B.
                    mC.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try

    End Function

    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC.Item("51B").Cap1 <> 0 Then
                mC.Item("51B").Total = mC.Item("51B").Cap1
            ElseIf mC.Item("51B").Cap2 <> 0 Then
                mC.Item("51B").Total = mC.Item("51B").Cap2
            ElseIf mC.Item("51B").Cap3 <> 0 Then
                mC.Item("51B").Total = mC.Item("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds 51C from a captured amount or, when nothing is captured, from the worker's
    ''' outstanding 51C balance records, taking this period's discount without going past the
    ''' remaining balance.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try

            Dim mS As CLS_SALDOS
            Dim SaldoActual As Double

            ' Only Cap1 counts here; a captured 51C with Cap1 = 0 is zeroed even if Cap2 or Cap3
            ' hold values.
            If mCONCEPTOS("51C").Capturado = True Then

                'preserva valor capturado
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each mS In mSALDOS
                        If mS.ClaveConcepto = "51C" Then
                            ' Saldo 100 with Descuento 30 leaves 70, so 30 is added and the
                            ' balance becomes 70. Saldo 20 with Descuento 30 leaves -10, so only
                            ' the 20 left is added and the balance becomes 0.
                            SaldoActual = mS.Saldo - mS.Descuento
                            Dim mC As CLS_CONCEPTO = mCONCEPTOS("51C")
                            ' The amount is added to the total already in place, so several
                            ' matching balance records add up. Saldo, however, keeps only the
                            ' value from the last match.
                            mC.Total = mC.Total + IIf(SaldoActual > 0, mS.Descuento, mS.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(SaldoActual > 0, SaldoActual, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Replaces the 51E total with the first nonzero of Cap1, Cap2 and Cap3, whatever the Capturado
    ''' flag says. If all are zero, the existing total stays.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC.Item("51E").Cap1 <> 0 Then
                mC.Item("51E").Total = mC.Item("51E").Cap1
            ElseIf mC.Item("51E").Cap2 <> 0 Then
                mC.Item("51E").Total = mC.Item("51E").Cap2
                'preserva valores capturados
            ElseIf mC.Item("51E").Cap3 <> 0 Then
                mC.Item("51E").Total = mC.Item("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This routine and the similar ones below use Cap1 only when the concept is flagged as
    ''' captured. They clear Exento and Gravado in every case, so these concepts never carry an
    ''' exempt or taxed split.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC.Item("51B").Capturado Then mC.Item("51B").Total = mC.Item("51B").Cap1
            mC.Item("51B").Exento = 0
            mC.Item("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try
    End Function
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC.Item("51C").Capturado Then mC.Item("51C").Total = mC.Item("51C").Cap1
            mC.Item("51C").Exento = 0
            mC.Item("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try
    End Function
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC.Item("51D").Capturado Then mC.Item("51D").Total = mC.Item("51D").Cap1
            mC.Item("51D").Exento = 0
            mC.Item("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC.Item("51E").Capturado Then mC.Item("51E").Total = mC.Item("51E").Cap1
            mC.Item("51E").Exento = 0
            mC.Item("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51G to 10% of the fee total in 01A, as a positive amount: 01A = 10000 gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim mKTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mK As CLS_PERIODO = mPERIODO
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim VH As Double
            VH = mC.Item("01A").Total

            Dim Iva51F As Double
            Iva51F = VH * 0.1
            mC.Item("51G").Total = Iva51F

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try


    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC.Item("51H").Capturado Then mC.Item("51H").Total = mC.Item("51H").Cap1
            mC.Item("51H").Exento = 0
            mC.Item("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try
    End Function
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC.Item("51I").Capturado Then mC.Item("51I").Total = mC.Item("51I").Cap1
            mC.Item("51I").Exento = 0
            mC.Item("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, 51J is 16% of 01A with its sign reversed: 01A = 10000 gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC.Item("51J").Capturado Then
                mC.Item("51J").Total = mC.Item("51J").Cap1
            Else
                mC.Item("51J").Total = mC.Item("01A").Total * 0.16 * -1
            End If

            mC.Item("51J").Exento = 0
            mC.Item("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the withheld amount from 51J, so 51J must already be calculated for the period.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC.Item("51F").Capturado Then
                mC.Item("51F").Total = mC.Item("51F").Cap1
            Else
                ' Two thirds of 51J with the sign reversed: a 51J of -1600 gives 1066.67.
                mC.Item("51F").Total = (mC.Item("51J").Total / 3) * 2 * -1
            End If

            mC.Item("51F").Exento = 0
            mC.Item("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try
    End Function

End Class
