' Computes payroll tax amounts for one worker and one payroll period and writes them into the
' Total of concepts looked up by string key ("IMP1", "CRED", "SUBS", "51", "51A", "51B", "51C").
' Each method reads day and pay concepts from the current-period collection, and some also read
' month-to-date amounts from a second collection through AcumuladoMensual. Tax comes from tables
' returned by CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113/114/115 or from
' CLS_IMPUESTOS.CalculoReglamento113_. In most places a captured concept (Capturado, Cap1..Cap3)
' overrides the computed value, with the first nonzero capture taking precedence. None of the
' functions sets a return value; results exist only as mutated concept Totals, and any exception
' is shown in a MessageBox, keeping whatever Totals were already written.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.NOMINA
Imports LORVAVEX.DATOS

Partial Public Class CLS_TELVEDEX : Implements I_FORMULARIO

    ''' <summary>
    ''' Builds a month-to-date taxable base for PGR1 by adding the current total, the amount
    ''' accumulated this month and the daily salary for the days still to come. It prices that base
    ''' on the 113 and 115 tables and assigns this period a share of the monthly tax and credit. At
    ''' month end the share is the monthly figure less what has already been accumulated; in other
    ''' periods it is prorated by days. IMP1 minus CRED is then split into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mPgr1 As Double
        Dim vContext As CLS_TRABAJADORc
        Dim vConceptos As CLS_COLLECTION_CONCEPTOS
        Dim ISPT1 As Double, CRED As Double, SUBS As Double
        Dim mDiasProyecta As Integer
        Dim mDiasCont, mDiasCont2 As Double
        Dim cISPT1 As Double, cCRED As Double, cSUBS As Double, cS51 As Double, IX As Integer, IND As Integer
        Dim mDias As Integer, aTope As Double
        Dim Factor, PagLqFlt As Double, mDiasSum As Double
        Dim TablaISPT As CLS_TABLAS_IMPUESTOS
        Dim TablaCres As CLS_TABLAS_IMPUESTOS
        Dim TablaSubs As CLS_TABLAS_IMPUESTOS
        Dim mPeriodoL As CLS_PERIODO
        Dim DivisionMes As Double
        Try
            vContext = mTRABAJADOR
            vConceptos = mCONCEPTOS
            mPeriodoL = mPERIODO
            Dim mConceptosMes As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' Counts the periods left in the month, including the current one. For example,
            ' SecuenciasMes 4 and SecuenciaActual 2 give 3. The clamp to 1 guards against a
            ' sequence past the month's count.
            DivisionMes = mPeriodoL.SecuenciasMes - mPeriodoL.SecuenciaActual + 1
            If DivisionMes <= 0 Then
                DivisionMes = 1
            End If
            ' Days per period: 7 for "SEMANAL" and 15 for every other category, so any category
            ' that is not weekly is treated as 15-day.
            IND = CInt(IIf(mPeriodoL.Categoria = "SEMANAL", 7, 15))
            ' Future days still to be paid after this period, which is 0 at month end. Example:
            ' DivisionMes 3 weekly gives 21, and after subtracting the current period's 7 this
            ' becomes 14. With DivisionMes 1 the result is 7 - 7 = 0.
            PagLqFlt = CDbl(IIf(mPeriodoL.IsMesFin, 0, DivisionMes * IND))
            If PagLqFlt > 0 Then
                PagLqFlt = PagLqFlt - IND
            End If
            ' Same remaining-days figure but keeping the current period: 21 in the example above.
            ' It serves as a divisor only in the branches that are not month end, where
            ' DivisionMes is at least 1, so there it is always at least IND.
            mDiasCont = CDbl(IIf(mPeriodoL.IsMesFin, 0, DivisionMes * IND))
            ' Days in the whole month, such as 4 × 7 = 28. It is used only to prorate a negative
            ' 51A at month end.
            mDias = mPeriodoL.SecuenciasMes * IND
            ' The current period's days, counted from the DVIG, SEPD and DVAC totals.
            Dim mDdiasVac As Double = vConceptos("DVIG").Total + vConceptos("SEPD").Total + vConceptos("DVAC").Total
            ' Month-to-date days, counted including the current ones. The tests "mDiasAntes +
            ' mDdiasVac = 0" below therefore hold only when the month has no such days at all.
            ' CInt rounds the Double sum.
            Dim mDiasAntes As Integer = CInt(mDdiasVac + mConceptosMes("DVIG").AcumuladoMensual + mConceptosMes("SEPD").AcumuladoMensual + mConceptosMes("DVAC").AcumuladoMensual)
            ' A captured PGR1 takes Cap1 alone and is used as the whole monthly base, with no
            ' accumulated or projected pay added.
            If vConceptos("PGR1").Capturado Then
                vConceptos("PGR1").Total = vConceptos("PGR1").Cap1
                mPgr1 = vConceptos("PGR1").Total
            Else
                ' Example: current 1000, accumulated 2000, daily salary 100 and PagLqFlt 14 give a
                ' base of 1000 + 2000 + 1400 = 4400.
                mPgr1 = vConceptos("PGR1").Total + mConceptosMes("PGR1").AcumuladoMensual + vContext.SueldoDiario * PagLqFlt
            End If
            ' The guard looks at the current period's PGR1 only. A period with no pay zeroes IMP1
            ' and CRED even if earlier periods this month had pay.
            If vConceptos("PGR1").Total > 0 Then
                TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPgr1)
                TablaSubs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPgr1)
                TablaCres = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPgr1)
                If vConceptos("IMP1").Capturado Then
                    vConceptos("IMP1").Total = vConceptos("IMP1").Cap1
                Else
                    '...........................................
                    aTope = TablaISPT.LimiteInferior
                    cS51 = TablaISPT.CuotaFija
                    Factor = TablaISPT.Excedente / 100
                    '...........................................
                    ISPT1 = (mPgr1 - aTope) * Factor + cS51
                    ' For weekly periods, month end takes the monthly tax less the IMP1 already
                    ' accumulated. Otherwise the remaining tax is spread over the remaining days
                    ' and charged for this period's days. Example: (340 − 100) / 21 × 7 = 80.
                    If mPeriodoL.Categoria = "SEMANAL" Then
                        If mPeriodoL.IsMesFin Then
                            If mDiasAntes + mDdiasVac = 0 Then
                                vConceptos("IMP1").Total = 0
                            Else
                                vConceptos("IMP1").Total = ISPT1 - mConceptosMes("IMP1").AcumuladoMensual
                            End If
                        Else
                            If mDiasAntes + mDdiasVac = 0 Then
                                vConceptos("IMP1").Total = 0
                            Else
                                vConceptos("IMP1").Total = (ISPT1 - mConceptosMes("IMP1").AcumuladoMensual) / mDiasCont * mDdiasVac
                            End If
                        End If
                    End If
                    ' The quincenal branch outside month end does not subtract the accumulated
                    ' IMP1. Example: DivisionMes 2 gives mDiasCont 30, and 340 / 30 × 15 = 170.
                    ' Categories other than SEMANAL and QUINCENAL leave IMP1's Total as it came
                    ' in.
                    If mPeriodoL.Categoria = "QUINCENAL" Then
                        If mPeriodoL.IsMesFin Then
                            If mDiasAntes + mDdiasVac = 0 Then
                                vConceptos("IMP1").Total = 0
                            Else
                                vConceptos("IMP1").Total = ISPT1 - mConceptosMes("IMP1").AcumuladoMensual
                            End If
                        Else
                            If mDiasAntes + mDdiasVac = 0 Then
                                vConceptos("IMP1").Total = 0
                            Else
                                vConceptos("IMP1").Total = ISPT1 / mDiasCont * mDdiasVac
                            End If
                        End If
                    End If
                End If
                ' A captured CRED uses Cap1 only and skips all proration.
                If vConceptos("CRED").Capturado Then
                    vConceptos("CRED").Total = vConceptos("CRED").Cap1
                Else
                    ' The credit is the fixed amount of the 115 table row alone, with no excess
                    ' part.
                    CRED = TablaCres.CuotaFija
                    ' A positive credit is split across periods exactly as IMP1 is, including the
                    ' quincenal case that does not subtract the accumulated credit.
                    If CRED > 0 Then
                        If mPeriodoL.Categoria = "SEMANAL" Then
                            If mPeriodoL.IsMesFin Then
                                If mDiasAntes + mDdiasVac = 0 Then
                                    vConceptos("CRED").Total = 0
                                Else
                                    vConceptos("CRED").Total = CRED - mConceptosMes("CRED").AcumuladoMensual
                                End If
                            Else
                                If mDiasAntes + mDdiasVac = 0 Then
                                    vConceptos("CRED").Total = 0
                                Else
                                    vConceptos("CRED").Total = (CRED - mConceptosMes("CRED").AcumuladoMensual) / mDiasCont * mDdiasVac
                                End If
                            End If
                        End If
                        If mPeriodoL.Categoria = "QUINCENAL" Then
                            If mPeriodoL.IsMesFin Then
                                If mDiasAntes + mDdiasVac = 0 Then
                                    vConceptos("CRED").Total = 0
                                Else
                                    vConceptos("CRED").Total = CRED - mConceptosMes("CRED").AcumuladoMensual
                                End If
                            Else
                                If mDiasAntes + mDdiasVac = 0 Then
                                    vConceptos("CRED").Total = 0
                                Else
                                    vConceptos("CRED").Total = CRED / mDiasCont * mDdiasVac
                                End If
                            End If
                        End If
                    Else
                        ' When the table gives no positive credit, any credit already accumulated
                        ' this month is reversed. For example, an accumulated 50 sets CRED to −50.
                        vConceptos("CRED").Total = 0
                        If mConceptosMes("CRED").AcumuladoMensual > 0 Then
                            vConceptos("CRED").Total = (mConceptosMes("CRED").AcumuladoMensual * (-1))
                        End If
                    End If
                End If
            Else
                vConceptos("IMP1").Total = 0
                vConceptos("CRED").Total = 0
            End If
            ' The net amount goes to 51 when positive and to 51A when negative. An exact zero
            ' leaves both concepts with whatever Totals they already held.
            cS51 = vConceptos("IMP1").Total - vConceptos("CRED").Total
            If cS51 > 0 Then
                vConceptos("51").Total = cS51
                vConceptos("51A").Total = 0
            ElseIf cS51 < 0 Then
                vConceptos("51").Total = 0
                vConceptos("51A").Total = cS51
            End If
            ' Outside month end a negative net is not kept. Both outputs are cleared, and CRED is
            ' set equal to IMP1 so that the two cancel. This means a negative result only survives
            ' in month-end periods.
            If Not mPeriodoL.IsMesFin And Not vConceptos("51A").Total = 0 Then
                vConceptos("51").Total = 0
                vConceptos("51A").Total = 0
                vConceptos("CRED").Total = vConceptos("IMP1").Total
            End If
            ' At month end a negative 51A is scaled by the month's days over mDias. Example: −60
            ' with 14 days out of 28 becomes −30, and a full 28 days keeps −60.
            If mPeriodoL.IsMesFin And vConceptos("51A").Total < 0 Then
                vConceptos("51A").Total = vConceptos("51A").Total / mDias * (mConceptosMes("DVIG").AcumuladoMensual + mConceptosMes("SEPD").AcumuladoMensual + mConceptosMes("DVAC").AcumuladoMensual + mDdiasVac)
            End If
            ' For a captured 51 the first nonzero Cap wins. If all three are zero, 51 keeps its
            ' computed value, but 51A is still cleared.
            If vConceptos("51").Capturado Then
                If vConceptos("51").Cap1 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap1
                ElseIf vConceptos("51").Cap2 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap2
                ElseIf vConceptos("51").Cap3 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap3
                End If
                vConceptos("51A").Total = 0
            End If
            ' Because 51A is checked after 51, when both are captured 51A wins and 51 ends at
            ' zero.
            If vConceptos("51A").Capturado Then
                If vConceptos("51A").Cap1 <> 0 Then
                    vConceptos("51A").Total = vConceptos("51A").Cap1
                ElseIf vConceptos("51A").Cap2 <> 0 Then
                    vConceptos("51A").Total = vConceptos("51A").Cap2
                ElseIf vConceptos("51A").Cap3 <> 0 Then
                    vConceptos("51A").Total = vConceptos("51A").Cap3
                End If
                vConceptos("51").Total = 0
            End If
        Catch ex As Exception
            ' The message carries the worker's Clave. Totals written before the failure are kept.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & vContext.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Scales this period's PGR1 to a fixed number of days (gPARAMS02.DiasProyecta) and computes
    ''' tax and credit on that projected amount. Both are then scaled back to the days actually
    ''' counted, and the net is split into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim vContext As CLS_TRABAJADORc
        Dim vConceptos As CLS_COLLECTION_CONCEPTOS
        Dim vPeriodo As CLS_PERIODO
        Dim vAnual As CLS_COLLECTION_CONCEPTOS
        Dim cISPT1, ISPT1, mISPT1, cSubs, Subs, Cred, ISPT2 As Double
        Dim mDias, mDiasAcp, mDiasAusen As Double
        Dim TablaISPT As CLS_TABLAS_IMPUESTOS
        Dim TablaCreditos As CLS_TABLAS_IMPUESTOS
        Dim TablaSubsidios As CLS_TABLAS_IMPUESTOS
        Dim mBASEDT113 As Double, mBASEDT115 As Double, mDiasProyecta As Double
        Dim DifLimInf, mCredito, cCredito, CuotaFija, Excedente, Factor113, mCuotaFijaI As Double
        Dim MLIPRV87, MCFIPRV87, MPORPRV87 As Double
        Dim ISPTBRUTO As Double, SUBSIDIO As Double
        Dim mISPT1_ As Double, Formula As String
        Try
            vContext = mTRABAJADOR
            vConceptos = mCONCEPTOS
            vPeriodo = mPERIODO
            vAnual = mANUALES
            mDiasProyecta = gPARAMS02.DiasProyecta
            ' Counted days are the sum of six day concepts minus absences in DAUS.
            mDias = vConceptos("DVIG").Total + vConceptos("DPEND").Total + vConceptos("DVAC").Total _
                + vConceptos("DIASC").Total + vConceptos("SEPD").Total + vConceptos("DFXV").Total
            mDias = mDias - vConceptos("DAUS").Total
            If vConceptos("PGR1").Total > 0 Then
                ' Example: PGR1 1500 over 15 days with DiasProyecta 30 projects to 3000. When
                ' there are no positive days the base is 0.
                mBASEDT113 = CDbl(IIf(mDias > 0, vConceptos("PGR1").Total / mDias * mDiasProyecta, 0))
                ' A captured PGR1 (first nonzero Cap) replaces both the total and the base, and it
                ' is used unscaled as the projected amount.
                If vConceptos("PGR1").Cap1 <> 0 Then
                    vConceptos("PGR1").Total = vConceptos("PGR1").Cap1
                    mBASEDT113 = vConceptos("PGR1").Total
                ElseIf vConceptos("PGR1").Cap2 <> 0 Then
                    vConceptos("PGR1").Total = vConceptos("PGR1").Cap2
                    mBASEDT113 = vConceptos("PGR1").Total
                ElseIf vConceptos("PGR1").Cap3 <> 0 Then
                    vConceptos("PGR1").Total = vConceptos("PGR1").Cap3
                    mBASEDT113 = vConceptos("PGR1").Total
                End If
                TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASEDT113)
                TablaSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASEDT113)
                TablaCreditos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASEDT113)
                DifLimInf = TablaISPT.LimiteInferior
                mCuotaFijaI = TablaISPT.CuotaFija
                Excedente = TablaISPT.Excedente / 100
                ' Example: base 3000, limit 2500, 10% and fixed 200 give 250 for the projected
                ' span. Scaled back, 250 / 30 × 15 = 125 for this period.
                ISPT2 = (mBASEDT113 - DifLimInf) * Excedente + mCuotaFijaI
                ISPT2 = (ISPT2 / mDiasProyecta) * mDias
                vConceptos("IMP1").Total = ISPT2
                ' For a captured IMP1 the first nonzero Cap overrides the result. If all Caps are
                ' zero, the computed tax stays.
                If vConceptos("IMP1").Capturado Then
                    If vConceptos("IMP1").Cap1 <> 0 Then
                        vConceptos("IMP1").Total = vConceptos("IMP1").Cap1
                    ElseIf vConceptos("IMP1").Cap2 <> 0 Then
                        vConceptos("IMP1").Total = vConceptos("IMP1").Cap2
                    ElseIf vConceptos("IMP1").Cap3 <> 0 Then
                        vConceptos("IMP1").Total = vConceptos("IMP1").Cap3
                    End If
                End If
                ' SUBS is always zero here. The credit comes from the 115 table's fixed amount,
                ' prorated like the tax.
                vConceptos("SUBS").Total = 0
                Cred = TablaCreditos.CuotaFija
                Cred = (Cred / mDiasProyecta) * mDias
                vConceptos("CRED").Total = Cred
                ' A CRED capture overrides whenever any Cap is nonzero, without checking
                ' Capturado.
                If vConceptos("CRED").Cap1 <> 0 Then
                    vConceptos("CRED").Total = vConceptos("CRED").Cap1
                ElseIf vConceptos("CRED").Cap2 <> 0 Then
                    vConceptos("CRED").Total = vConceptos("CRED").Cap2
                ElseIf vConceptos("CRED").Cap3 <> 0 Then
                    vConceptos("CRED").Total = vConceptos("CRED").Cap3
                End If
            Else
                vConceptos("IMP1").Total = 0
                vConceptos("SUBS").Total = 0
                vConceptos("CRED").Total = 0
            End If
            ' The net is IMP1 minus SUBS and CRED. As in the other splits, an exact zero leaves 51
            ' and 51A untouched.
            cISPT1 = vConceptos("IMP1").Total - (vConceptos("SUBS").Total + vConceptos("CRED").Total)
            If cISPT1 > 0 Then
                vConceptos("51").Total = cISPT1
                vConceptos("51A").Total = 0
            ElseIf cISPT1 < 0 Then
                vConceptos("51").Total = 0
                vConceptos("51A").Total = cISPT1
            End If
            ' A captured 51 clears 51A before applying its Cap. The 51A block runs afterwards, so
            ' if both are captured 51A wins.
            If vConceptos("51").Capturado Then
                vConceptos("51A").Total = 0
                If vConceptos("51").Cap1 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap1
                ElseIf vConceptos("51").Cap2 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap2
                ElseIf vConceptos("51").Cap3 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap3
                End If
            End If
            If vConceptos("51A").Capturado Then
                vConceptos("51").Total = 0
                If vConceptos("51A").Cap1 <> 0 Then
                    vConceptos("51A").Total = vConceptos("51A").Cap1
                ElseIf vConceptos("51A").Cap2 <> 0 Then
                    vConceptos("51A").Total = vConceptos("51A").Cap2
                ElseIf vConceptos("51A").Cap3 <> 0 Then
                    vConceptos("51A").Total = vConceptos("51A").Cap3
                End If
            End If
        Catch ex As Exception
            ' Totals written before the failure are kept, and the message carries the worker's
            ' Clave.
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & vContext.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices two month-to-date bases on the tax tables: S6_1 includes salary for the days still to
    ''' come in the month, and S6 does not. Outside month end, this period's IMP1 and CRED are the
    ''' differences between the two results. At month end they are the full monthly amounts less
    ''' what has already been accumulated. The net is then adjusted by payroll type and by
    ''' month-to-date 51/51A before being written.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim vContext As CLS_TRABAJADORc
        Dim vConceptos As CLS_COLLECTION_CONCEPTOS
        Dim vAnual As CLS_COLLECTION_CONCEPTOS
        Dim S51 As Double, S51B As Double
        Dim ISPT1, CRED, SUBS, ISPT2, SUBS2 As Double
        Dim mDias, mDias2, mDiasProyecta, mDiasIMSS As Integer
        Dim TablaISPT, TablaCreditos, TablaSubsidios, TablaISPT2, TablaCreditos2, TablaSubsidios2 As CLS_TABLAS_IMPUESTOS
        Dim mBASEDT113, mBASEDT115 As Double
        Dim CuotaFija As Double, Excedente, DifLimInf, CuotaFija2, DifLimInf2 As Double
        Dim Factor113, mCredito, mDiasAcp As Double, CredDiasIMSS, LiqISPT1, LiqSUBS, LiqCRED As Double
        Dim MLIPRV87, MCFIPRV87, MPORPRV87 As Double
        Dim S6, S6_1, PORIMP, PORCRED, PORSUBS, ISPTBRUTO, SUBSIDIO As Double
        Dim mISPT1_, cISPT1, cCredito As Double
        Dim vPeriodoL As CLS_PERIODO
        Dim DivisionMes, DiasConciliaAnual, vPago As Integer, LiqISPT9, LiqCRED9, LiqSUBS9 As Double
        Dim mDifHabiles, DiasCompensa As Double
        Dim CDIAPAG As Integer
        Try
            vContext = mTRABAJADOR
            vConceptos = mCONCEPTOS
            vPeriodoL = mPERIODO
            vAnual = mANUALES
            DivisionMes = vPeriodoL.SecuenciasMes - vPeriodoL.SecuenciaActual + 1
            ' mDiasIMSS holds the current period's days, and AcumuladoIMSS holds the days already
            ' accumulated this month. The latter decides whether proration applies below.
            mDiasIMSS = CInt(vConceptos("DVIG").Total + vConceptos("SEPD").Total + vConceptos("DVAC").Total)
            DiasConciliaAnual = CInt(mDiasIMSS + vAnual("DVIG").AcumuladoMensual + vAnual("SEPD").AcumuladoMensual + vAnual("DVAC").AcumuladoMensual)
            Dim AcumuladoIMSS As Integer = CInt(vAnual("DVIG").AcumuladoMensual + vAnual("SEPD").AcumuladoMensual + vAnual("DVAC").AcumuladoMensual)
            If DivisionMes <= 0 Then
                DivisionMes = 1
            End If
            ' Days per period are 7 for "SEMANAL" and 15 for any other category.
            CDIAPAG = CInt(IIf(vPeriodoL.Categoria = "SEMANAL", 7, 15))
            ' Days after the current period: 0 at month end, otherwise (DivisionMes − 1) × days
            ' per period. Example: 4 periods with the current one being the 2nd, weekly, gives 2 ×
            ' 7 = 14.
            vPago = CInt(IIf(vPeriodoL.IsMesFin, 0, (DivisionMes - 1) * CDIAPAG))
            ' Days in the whole month, used as the denominator in every proration below.
            mDias = vPeriodoL.SecuenciasMes * CDIAPAG
            ' S6_1 adds projected salary for the remaining days, but S6 does not. As in
            ' d_51_ISPT_ProyectaSUBSMen, the current period's days are left out of
            ' vPago.
            S6_1 = vConceptos("PGR1").Total + vAnual("PGR1").AcumuladoMensual + vContext.SueldoDiario * vPago
            S6 = vConceptos("PGR1").Total + vAnual("PGR1").AcumuladoMensual
            ' BANDERA is set when the projected tax exceeds the 115 table's fixed amount. It
            ' matters only for a negative net at month end.
            Dim BANDERA As Boolean = False
            If vConceptos("PGR1").Total > 0 Then
                ' As in the other methods, the amount stored in CRED comes from the 115 table,
                ' which here is held in TablaSubsidios.
                TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(S6_1)
                TablaCreditos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(S6_1)
                TablaSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(S6_1)
                DifLimInf = TablaISPT.LimiteInferior
                CuotaFija = TablaISPT.CuotaFija
                Excedente = TablaISPT.Excedente / 100
                ISPT1 = (S6_1 - DifLimInf) * Excedente + CuotaFija
                CuotaFija2 = TablaSubsidios.CuotaFija
                cISPT1 = ISPT1 - CuotaFija2
                cCredito = vAnual("IMP1").AcumuladoMensual - vAnual("CRED").AcumuladoMensual
                If cISPT1 > 0 Then
                    BANDERA = True
                End If
                '...........................................
                If vPeriodoL.IsMesFin = False Then   'Si se calcula mensual las retenciones iniciales se van reintegrando.
                    ' Example: S6_1 4400 gives a tax of 340, and S6 3000 (limit 2500, 10%, fixed
                    ' 200) gives 250. The period's IMP1 is therefore 90, and CRED is the
                    ' difference between the two bases' 115 fixed amounts.
                    TablaISPT2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(S6)
                    TablaCreditos2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(S6)
                    TablaSubsidios2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(S6)
                    DifLimInf2 = TablaISPT2.LimiteInferior
                    CuotaFija = TablaISPT2.CuotaFija
                    Excedente = TablaISPT2.Excedente / 100
                    ISPT2 = (S6 - DifLimInf2) * Excedente + CuotaFija
                    SUBS2 = TablaSubsidios2.CuotaFija
                    LiqISPT1 = (ISPT1 - ISPT2)  'se liquida en formatos anteriores, ya que el actual ya fue incrementado
                    LiqSUBS = (CuotaFija2 - SUBS2)  'sobre la base del Proyecta31 se efectua la liquidacion
                Else
                    ' At month end, the monthly tax and credit are reduced by the IMP1 and CRED
                    ' already accumulated this month.
                    LiqISPT1 = ISPT1 - vAnual("IMP1").AcumuladoMensual
                    LiqSUBS = CuotaFija2 - vAnual("CRED").AcumuladoMensual
                End If
                vConceptos("IMP1").Total = LiqISPT1
                vConceptos("CRED").Total = LiqSUBS
                vConceptos("SUBS").Total = 0
                ' For a captured IMP1 the first nonzero Cap applies. CRED below is overridden by
                ' any nonzero Cap without checking Capturado.
                If vConceptos("IMP1").Capturado Then
                    If vConceptos("IMP1").Cap1 <> 0 Then
                        vConceptos("IMP1").Total = vConceptos("IMP1").Cap1
                    ElseIf vConceptos("IMP1").Cap2 <> 0 Then
                        vConceptos("IMP1").Total = vConceptos("IMP1").Cap2
                    ElseIf vConceptos("IMP1").Cap3 <> 0 Then
                        vConceptos("IMP1").Total = vConceptos("IMP1").Cap3
                    End If
                End If
                If vConceptos("CRED").Cap1 <> 0 Then
                    vConceptos("CRED").Total = vConceptos("CRED").Cap1
                ElseIf vConceptos("CRED").Cap2 <> 0 Then
                    vConceptos("CRED").Total = vConceptos("CRED").Cap2
                ElseIf vConceptos("CRED").Cap3 <> 0 Then
                    vConceptos("CRED").Total = vConceptos("CRED").Cap3
                End If
            Else
                vConceptos("IMP1").Total = 0
                vConceptos("CRED").Total = 0
                vConceptos("SUBS").Total = 0
            End If

            ' When this is the first period with days this month, IMP1 and CRED are prorated by
            ' current days over month days. Example: 90 / 28 × 7 = 22.5.
            If AcumuladoIMSS = 0 Then
                vConceptos("IMP1").Total = (vConceptos("IMP1").Total / mDias) * mDiasIMSS
                vConceptos("CRED").Total = (vConceptos("CRED").Total / mDias) * mDiasIMSS
            End If

            ' An exact zero net leaves 51 and 51A as they were.
            Dim liqImp As Double = vConceptos("IMP1").Total - vConceptos("CRED").Total
            If liqImp > 0 Then
                ' For a positive net at month end: payroll types other than "6" subtract the
                ' accumulated 51A, unless both 51 and 51A already have accumulated amounts. Type
                ' "6" instead prorates by current days over month days.
                If vPeriodoL.IsMesFin Then
                    If vPeriodoL.TipoNomina.ToString().Trim() <> "6" Then
                        If (vAnual("51").AcumuladoMensual <> 0 And vAnual("51A").AcumuladoMensual <> 0) Then
                            liqImp = liqImp
                        Else
                            liqImp = liqImp - vAnual("51A").AcumuladoMensual
                        End If
                    Else
                        liqImp = (liqImp / mDias) * mDiasIMSS
                    End If
                End If
                vConceptos("51").Total = liqImp
                vConceptos("51A").Total = 0
            ElseIf liqImp < 0 Then
                ' For a negative net at month end: when BANDERA is set, the net is kept as is, or
                ' prorated for type "6". Without BANDERA, the accumulated 51 is subtracted, except
                ' for types other than "6" when both 51 and 51A have accumulated amounts; type "6"
                ' always subtracts and then prorates.
                If vPeriodoL.IsMesFin Then
                    If BANDERA Then
                        If vPeriodoL.TipoNomina.ToString().Trim() <> "6" Then
                            liqImp = liqImp
                        Else
                            liqImp = (liqImp / mDias) * mDiasIMSS
                        End If
                    Else
                        If vPeriodoL.TipoNomina.ToString().Trim() <> "6" Then
                            If (vAnual("51").AcumuladoMensual <> 0 And vAnual("51A").AcumuladoMensual <> 0) Then
                                liqImp = liqImp
                            Else
                                liqImp = liqImp - vAnual("51").AcumuladoMensual
                            End If
                        Else
                            liqImp = liqImp - vAnual("51").AcumuladoMensual
                            liqImp = (liqImp / mDias) * mDiasIMSS
                        End If
                    End If
                End If
                vConceptos("51").Total = 0
                vConceptos("51A").Total = liqImp
            End If
            ' Captured 51 and 51A each take the first nonzero Cap and zero the other. Since 51A is
            ' handled last, it wins when both are captured.
            If vConceptos("51").Capturado Then
                If vConceptos("51").Cap1 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap1
                ElseIf vConceptos("51").Cap2 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap2
                ElseIf vConceptos("51").Cap3 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap3
                End If
                vConceptos("51A").Total = 0
            End If
            If vConceptos("51A").Capturado Then
                If vConceptos("51A").Cap1 <> 0 Then
                    vConceptos("51A").Total = vConceptos("51A").Cap1
                ElseIf vConceptos("51A").Cap2 <> 0 Then
                    vConceptos("51A").Total = vConceptos("51A").Cap2
                ElseIf vConceptos("51A").Cap3 <> 0 Then
                    vConceptos("51A").Total = vConceptos("51A").Cap3
                End If
                vConceptos("51").Total = 0
            End If
            ' Captured IMP1 and CRED are reset to Cap1 after the net was taken. 51/51A may
            ' therefore reflect an earlier Cap2 or Cap3 override while IMP1 and CRED show Cap1.
            If vConceptos("IMP1").Capturado Then
                vConceptos("IMP1").Total = vConceptos("IMP1").Cap1
            End If
            If vConceptos("CRED").Capturado Then
                vConceptos("CRED").Total = vConceptos("CRED").Cap1
            End If
        Catch ex As Exception
            ' Totals written before the failure are kept, and the message carries the worker's
            ' Clave.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & vContext.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects PGR1 over a fixed 30.4166 days, prices tax, subsidy and credit on the tables, and
    ''' scales each back to the DNOM plus DPEND days. It writes IMP1, SUBS, SUBN and CRED, then
    ''' splits the net into 51 or 51A. The table lookup and tax run even when PGR1 is zero.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim vContext As CLS_TRABAJADORc
        Dim vConceptos As CLS_COLLECTION_CONCEPTOS
        Dim cISPT1, mDIFISPT As Double, cCRED, cISPT2, ISPT2, CRED, cS51 As Double
        Dim cSUBS, cSUBSC, SUBS, SUBSC As Double
        Dim mDias As Double, dtTable As DataTable, mDiasProyecta As Double
        Dim i As Integer, Y As Integer
        Dim TablaISPT As CLS_TABLAS_IMPUESTOS
        Dim TablaCreditos As CLS_TABLAS_IMPUESTOS
        Dim TablaSubsidios As CLS_TABLAS_IMPUESTOS
        Dim vPeriodoL As CLS_PERIODO
        Dim mBASEDT113 As Double
        Dim CuotaFija, Excedente, DifLimInf, DifLimInf2, Factor113, Factor114, CuotaFija2 As Double
        Dim MLIPRV87, MCFIPRV87, MPORPRV87, PORCRED, PORSUBS, SUM2, AFACT114 As Double
        Dim BaseCargaFiscal, TotCargaFiscal, ISPTFINAL, SUBSTO, SUBSCTO As Double
        Dim BaseC113 As Double, LimInf As Double, ExcedenteT As Double
        Try

            vContext = mTRABAJADOR
            vConceptos = mCONCEPTOS
            vPeriodoL = mPERIODO

            ' The parameter value is immediately replaced by the fixed 30.4166, so only the
            ' constant takes part in this method.
            mDiasProyecta = gPARAMS02.DiasProyecta
            mDiasProyecta = 30.4166
            mDias = vConceptos("DNOM").Total + vConceptos("DPEND").Total
            '...........................................
            ' Unlike d_51_ISPT_ProyectaDiasFijos, a captured PGR1 is still projected by days.
            If vConceptos("PGR1").Cap1 <> 0 Then
                vConceptos("PGR1").Total = vConceptos("PGR1").Cap1
            ElseIf vConceptos("PGR1").Cap2 <> 0 Then
                vConceptos("PGR1").Total = vConceptos("PGR1").Cap2
            ElseIf vConceptos("PGR1").Cap3 <> 0 Then
                vConceptos("PGR1").Total = vConceptos("PGR1").Cap3
            End If
            ' Example: PGR1 2000 over 20 days gives 2000 / 20 × 30.4166 ≈ 3041.66. With no
            ' positive days the base is 0 and so is every prorated amount.
            mBASEDT113 = CDbl(IIf(mDias > 0, vConceptos("PGR1").Total / (mDias) * mDiasProyecta, 0))
            TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASEDT113)
            TablaCreditos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASEDT113)
            TablaSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASEDT113)
            ' The tax is computed on the projected base and then multiplied by mDias / 30.4166 to
            ' return to this period's days.
            DifLimInf = TablaISPT.LimiteInferior
            CuotaFija = TablaISPT.CuotaFija
            Excedente = TablaISPT.Excedente / 100
            '...........................................
            cISPT1 = ((mBASEDT113 - DifLimInf) * Excedente + CuotaFija)
            '...........................................
            vConceptos("IMP1").Total = (cISPT1 / mDiasProyecta) * mDias
            If vConceptos("IMP1").Capturado Then
                If vConceptos("IMP1").Cap1 <> 0 Then
                    vConceptos("IMP1").Total = vConceptos("IMP1").Cap1
                ElseIf vConceptos("IMP1").Cap2 <> 0 Then
                    vConceptos("IMP1").Total = vConceptos("IMP1").Cap2
                ElseIf vConceptos("IMP1").Cap3 <> 0 Then
                    vConceptos("IMP1").Total = vConceptos("IMP1").Cap3
                End If
            End If
            ' The subsidy amount multiplies the excess over the 114 table's lower limit by the 113
            ' table's rate and then by the 114 table's rate, adds the 114 fixed amount, and
            ' applies gPARAMS02.FactorSubcidio.
            DifLimInf2 = TablaCreditos.LimiteInferior
            CuotaFija2 = TablaCreditos.CuotaFija
            Factor114 = TablaCreditos.Excedente / 100
            '...........................................
            'Los Créditos se calculan sobre la BRUTA, no sobre la Si existen créditos en los últimos meses del ejercicio.
            SUBS = (((mBASEDT113 - DifLimInf2) * Excedente) * Factor114 + CuotaFija2) * gPARAMS02.FactorSubcidio
            ' SUBN receives the part of the same gross amount that the factor leaves out. Example:
            ' gross 100 with factor 0.8 gives SUBS 80 and SUBN 20, both prorated by days.
            vConceptos("SUBS").Total = (SUBS / mDiasProyecta) * mDias
            SUBSC = (((mBASEDT113 - DifLimInf2) * Excedente) * Factor114 + CuotaFija2 - SUBS)
            vConceptos("SUBN").Total = (SUBSC / mDiasProyecta) * mDias
            '...........................................
            'ahora.. Siempre se calcula el SUBSIDIO al 100%, aunque se modificará posteriormente..
            CRED = TablaSubsidios.CuotaFija
            ' The credit is the 115 fixed amount prorated by days. Any nonzero Cap overrides it
            ' without checking Capturado.
            vConceptos("CRED").Total = (CRED / mDiasProyecta) * mDias
            If vConceptos("CRED").Cap1 <> 0 Then
                vConceptos("CRED").Total = vConceptos("CRED").Cap1
            ElseIf vConceptos("CRED").Cap2 <> 0 Then
                vConceptos("CRED").Total = vConceptos("CRED").Cap2
            ElseIf vConceptos("CRED").Cap3 <> 0 Then
                vConceptos("CRED").Total = vConceptos("CRED").Cap3
            End If
            '...........................................
            cS51 = vConceptos("IMP1").Total - (vConceptos("SUBS").Total + vConceptos("CRED").Total)
            ' Here a zero or negative net always writes 51A, so both outputs are set on every run.
            If cS51 > 0 Then
                vConceptos("51").Total = cS51
                vConceptos("51A").Total = 0
            Else
                vConceptos("51").Total = 0
                vConceptos("51A").Total = cS51
            End If
            ' A captured 51 does not clear 51A. The 51A Caps below apply whenever one is nonzero,
            ' without checking Capturado and without clearing 51, so both can end up nonzero.
            If vConceptos("51").Capturado Then
                If vConceptos("51").Cap1 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap1
                ElseIf vConceptos("51").Cap2 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap2
                ElseIf vConceptos("51").Cap3 <> 0 Then
                    vConceptos("51").Total = vConceptos("51").Cap3
                End If
            End If
            If vConceptos("51A").Cap1 <> 0 Then
                vConceptos("51A").Total = vConceptos("51A").Cap1
            ElseIf vConceptos("51A").Cap2 <> 0 Then
                vConceptos("51A").Total = vConceptos("51A").Cap2
            ElseIf vConceptos("51A").Cap3 <> 0 Then
                vConceptos("51A").Total = vConceptos("51A").Cap3
            End If


        Catch ex As Exception
            ' Totals written before the failure are kept, and the message carries the worker's
            ' Clave.
            MessageBox.Show("d_51_ISPT_SA_ (" & vContext.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes 51B as the tax on the taxable part of concepts "30" and "21" when their Reglamento
    ''' is 86. The salary's own tax is the baseline, and each concept's extra tax is applied
    ''' proportionally to its full taxable amount. For special periods that are not IsEspecial2, it
    ''' also zeroes the regular tax concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim SUELDO As Double
        Dim SUELDO30, ANUAL30, PROYECTA30 As Double
        Dim SUELDOD7, ANUALD7, PROYECTAD7 As Double
        'NOTAS:
        '**********************************************
        'CALCULOS:
        '       Base Gravaba PROYECTADA = ( Dias Laborales * Sueldo Diario ) + ( Importe Reglamento /365 * Dias Laborales)
        '       ISPT PROYECTADO         = ISPT Base Gravaba PROYECTADA
        '       Impuesto Proporcional   = Importe Reglamento * (ISPT Proyectado-ISPT)/(Base Gravable - Importe Reglamento)
        '**********************************************
        Dim vConceptos As CLS_COLLECTION_CONCEPTOS
        Dim DIAS As Double
        Dim IGR_30, RGL_30, BXE_30 As Double
        Dim IGR_D7, RGL_D7, BXE_D7 As Double

        Dim PG30, vIMP30, vRED30, vIMPORTE30 As Double
        Dim PGD7, vIMPORTED7, vREDD7, vIMPORTED7_ As Double
        Dim ISPT01 As New CLS_IMPUESTOS
        Dim ISPT30 As New CLS_IMPUESTOS
        Dim ISPTD7 As New CLS_IMPUESTOS
        Dim vDIAREF30 As Double, vSUMA30 As Double
        Dim vDIAREFD7 As Double, vSUMAD7 As Double
        Dim vMONREF30 As Double
        Dim vMONREFD7 As Double
        Dim mDiasProyecta As Double

        Try

            vConceptos = mCONCEPTOS

            mDiasProyecta = gPARAMS02.DiasProyecta

            ' The monthly salary is the daily salary × DiasProyecta. Its tax in ISPT01 is the
            ' baseline that each concept's extra tax is measured against.
            SUELDO = mTRABAJADOR.SueldoDiario * mDiasProyecta

            ISPT01.CalculoReglamento113_(SUELDO)

            ' For concept "30", a captured 51B supplies the amount from its Cap1. Otherwise a
            ' captured 51D supplies its Cap1 only when Cap3 is 1, and any other Cap3 leaves the
            ' amount at 0.
            If vConceptos("30").Reglamento = 86 Then

                'PAGO ANUAL - AQUINALDO
                If vConceptos("51B").Capturado Then
                    vSUMA30 = vConceptos("51B").Cap1
                ElseIf vConceptos("51D").Capturado Then
                    If vConceptos("51D").Cap3 = 1 Then
                        vSUMA30 = vConceptos("51D").Cap1
                    End If
                Else
                    ' Example: taxable 7300 with DiasProyecta 30 adds 600 to the month. If that
                    ' raises the tax by 60, the rate is 0.1, and the amount on the full 7300 is
                    ' 730.
                    BXE_30 = vConceptos("30").Total - vConceptos("EX30").Total
                    IGR_30 = BXE_30 / 365 * mDiasProyecta 'Es el Impuesto Proporcional 
                    PG30 = SUELDO + IGR_30
                    ISPT30.CalculoReglamento113_(PG30)
                    RGL_30 = ISPT30.ISPT - ISPT01.ISPT    'ISPT GRAVADO
                    ' The zero guard covers a concept with no taxable excess, which would
                    ' otherwise divide by zero.
                    If Not (IGR_30 = 0) Then
                        vMONREF30 = RGL_30 / IGR_30         'MONTO IMPUESTO REGLAMENTO
                        vSUMA30 = BXE_30 * vMONREF30
                    Else
                        vSUMA30 = 0
                    End If
                End If

            Else
                vSUMA30 = 0
            End If

            'PAGO SEMANAL
            If vConceptos("21").Reglamento = 86 Then
                BXE_D7 = vConceptos("21").Total - vConceptos("EX21").Total
                IGR_D7 = BXE_D7 / 365 * 30.4             'Es el Impuesto Proporcional
                PGD7 = SUELDO + IGR_D7
                ISPTD7.CalculoReglamento113_(PGD7)
                RGL_D7 = ISPTD7.ISPT - ISPT01.ISPT    'ISPT GRAVADO
                If Not (IGR_D7 = 0) Then
                    vMONREFD7 = RGL_D7 / IGR_D7         'MONTO IMPUESTO REGLAMENTO
                    vSUMAD7 = BXE_D7 * vMONREFD7
                Else
                    vSUMAD7 = 0
                End If
            Else
                vSUMAD7 = 0
            End If
            ' 51B is always overwritten with the sum. A captured 51B counts only through its Cap1
            ' in the "30" part.
            vConceptos("51B").Total = vSUMA30 + vSUMAD7

            ' In special periods that are not IsEspecial2, the regular outputs are zeroed so that
            ' 51B is the only tax written.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                vConceptos("51A").Total = 0
                vConceptos("51").Total = 0
                vConceptos("IMP1").Total = 0
                vConceptos("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C either from a captured amount or by applying the salary's effective tax rate for
    ''' the calendar month to PGR3.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim Sueldo, ISPT As Double
        Dim IMPORTE, mIMPORTE_CONCEPTO As Double
        Dim BASE, FACTOR As Double
        Dim IMPUESTO As Double
        Dim DIAS As Integer
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim ISPT01 As New CLS_IMPUESTOS

        Try
            mCONCEPTO = mCONCEPTOS("51C")

            ' The first nonzero Cap is used, and when all three are zero the total is set to 0
            ' rather than computed.
            If mCONCEPTO.Capturado Then

                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Uses the number of days in the calendar month of FechaInicial. Example: daily
                ' salary 100 in a 31-day month gives 3100. A tax of 310 on that is a rate of 0.1,
                ' so PGR3 500 yields 51C 50.
                DIAS = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Sueldo = mTRABAJADOR.SueldoDiario * DIAS
                ISPT01.CalculoReglamento113_(Sueldo)
                FACTOR = ISPT01.ISPT / Sueldo
                mIMPORTE_CONCEPTO = mCONCEPTOS("PGR3").Total
                ISPT = mIMPORTE_CONCEPTO * FACTOR
                mCONCEPTO.Total = ISPT
            End If

        Catch ex As Exception
            ' The message names the method. Any Total set before the failure is kept.
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

End Class
