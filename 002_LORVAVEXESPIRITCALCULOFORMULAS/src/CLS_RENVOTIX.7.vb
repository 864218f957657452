' Payroll formulas that fill the tax-related entries of a concept collection for one worker and
' period. They read other entries' Total, Cap1 to Cap3 and Capturado values, and write Total,
' Exento, Gravado or Saldo back into the same collection. Most formulas follow one shape: compute
' a value, then let a captured amount replace it, taking the first nonzero of Cap1, Cap2 and Cap3.
' Several formulas read or clear entries that others here write, such as 51J before 51F, or IMP1,
' 51, 51A and CRED, which d_51x_REGLAMENTO_86_ zeroes in some special periods, so the order in
' which the caller runs them changes the results. Each formula catches its own exceptions and
' shows a message box, leaving any entries already written in place, and none returns a value.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

#Region "FORMULAS"

    ''' <summary>
    ''' Computes the periodic tax, subsidy and credit from the taxable amount in PGR1. The amount is
    ''' divided by the paid days (DNOM plus DPEND) and multiplied by 30.4166, looked up in three tax
    ''' tables, and each table result is scaled back to the paid days. Example: PGR1 of 3000 over 15
    ''' days gives a base of 3000 / 15 * 30.4166 = 6083.32.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRABAJADORc_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPeriodo_ As CLS_PERIODO = mPERIODO

            ' The basis used below is 30.4166; the value read from gPARAMS02.DiasProyecta is
            ' replaced on the same line.
            Dim DiasBimestral As Double = gPARAMS02.DiasProyecta : DiasBimestral = 30.4166

            '   DNOM + DPEND
            Dim DNOMD_G01 As Double = mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total
            ' With zero paid days the Double division yields Infinity or NaN rather than raising,
            ' so the catch block is not reached for that case.
            Dim VALOR_SB_G01 As Double = (mCONCEPTOS_("PGR1").Total) / DNOMD_G01 * DiasBimestral
            ' A captured amount replaces the PGR1 total itself, not only the base, so later
            ' formulas reading PGR1 see the captured figure; only a nonzero Cap value is checked
            ' here, not Capturado.
            If mCONCEPTOS_("PGR1").Cap1 <> 0 Then
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1
                VALOR_SB_G01 = (mCONCEPTOS_("PGR1").Total) / DNOMD_G01 * DiasBimestral
            ElseIf mCONCEPTOS_("PGR1").Cap2 <> 0 Then
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap2
                VALOR_SB_G01 = (mCONCEPTOS_("PGR1").Total) / DNOMD_G01 * DiasBimestral
            ElseIf mCONCEPTOS_("PGR1").Cap3 <> 0 Then
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap3
                VALOR_SB_G01 = (mCONCEPTOS_("PGR1").Total) / DNOMD_G01 * DiasBimestral
            End If

            ' All three tables are chosen by the same scaled base: the first feeds IMP1, the
            ' second feeds SUBS and SUBN, and only the fixed fee of the third feeds CRED.
            Dim mExpIsr As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(VALOR_SB_G01)
            Dim mSubsIsr As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(VALOR_SB_G01)
            Dim mCreditoIsr As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(VALOR_SB_G01)

            Dim LimiteInferior As Double = mExpIsr.LimiteInferior
            Dim CuotaFija As Double = mExpIsr.CuotaFija
            ' Excedente is held as a percentage, so 10 becomes a rate of 0.10.
            Dim Excedente As Double = mExpIsr.Excedente / 100

            ' The tax is the part above the lower limit times the rate, plus the fixed fee.
            ' Example: base 6083.32, limit 5000, rate 0.10 and fee 300 give 108.33 + 300 = 408.33,
            ' and IMP1 becomes 408.33 / 30.4166 * 15 ≈ 201.37.
            Dim IsrPorPagarDiasDelMes As Double = ((VALOR_SB_G01 - LimiteInferior) * Excedente) + CuotaFija
            mCONCEPTOS_("IMP1").Total = ((IsrPorPagarDiasDelMes / DiasBimestral) * DNOMD_G01)

            ' Unlike PGR1 and CRED, IMP1 takes a captured amount only when Capturado is set.
            If mCONCEPTOS_("IMP1").Capturado Then
                If mCONCEPTOS_("IMP1").Cap1 <> 0 Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
                ElseIf mCONCEPTOS_("IMP1").Cap2 <> 0 Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap2
                ElseIf mCONCEPTOS_("IMP1").Cap3 <> 0 Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap3
                End If
            End If

            Dim LimiteInferior2 As Double = mSubsIsr.LimiteInferior
            Dim CuotaFija2 As Double = mSubsIsr.CuotaFija
            Dim Excedente2 As Double = mSubsIsr.Excedente / 100

            ' This multiplies the amount above the second table's limit by both the first table's
            ' rate and the second table's rate, adds the second fee, and scales by FactorSubcidio.
            ' SUBS gets the scaled figure; SUBN gets the unscaled figure minus it, so the two add
            ' up to the unscaled amount. Example: unscaled 200 with factor 0.9 splits into 180 and
            ' 20 before the day scaling.
            Dim IsrPorPagarDiasDelMes2 As Double = (((VALOR_SB_G01 - LimiteInferior2) * Excedente * Excedente2) + CuotaFija2) * gPARAMS02.FactorSubcidio
            mCONCEPTOS_("SUBS").Total = IsrPorPagarDiasDelMes2 / DiasBimestral * DNOMD_G01
            mCONCEPTOS_("SUBN").Total = (((VALOR_SB_G01 - LimiteInferior2) * Excedente * Excedente2) + CuotaFija2 - IsrPorPagarDiasDelMes2) / DiasBimestral * DNOMD_G01

            ' The credit is spread over the paid days like the other results, and a nonzero Cap
            ' value below overrides it without checking Capturado.
            Dim IsrPorPagarDiasDelMes3 As Double = (mCreditoIsr.CuotaFija)
            mCONCEPTOS_("CRED").Total = IsrPorPagarDiasDelMes3 / DiasBimestral * DNOMD_G01
            If mCONCEPTOS_("CRED").Cap1 <> 0 Then
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
            ElseIf mCONCEPTOS_("CRED").Cap2 <> 0 Then
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap2
            ElseIf mCONCEPTOS_("CRED").Cap3 <> 0 Then
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap3
            End If

            ' Net tax is IMP1 minus subsidy and credit. A positive result goes to 51; otherwise
            ' 51A receives it, zero or negative, and 51 is zero. Example: IMP1 500, SUBS 200 and
            ' CRED 400 give -100, so 51 = 0 and 51A = -100.
            Dim mResult51 As Double = (mCONCEPTOS_("IMP1").Total) - (mCONCEPTOS_("SUBS").Total + mCONCEPTOS_("CRED").Total)
            If mResult51 > 0 Then
                mCONCEPTOS_("51").Total = mResult51
                mCONCEPTOS_("51A").Total = 0
            Else
                mCONCEPTOS_("51").Total = 0
                mCONCEPTOS_("51A").Total = mResult51
            End If

            ' Overrides are applied after the split, so a captured 51 moves nothing into 51A, and
            ' 51A below accepts a nonzero Cap value even without Capturado.
            If mCONCEPTOS_("51").Capturado Then
                If mCONCEPTOS_("51").Cap1 <> 0 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                ElseIf mCONCEPTOS_("51").Cap2 <> 0 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap2
                ElseIf mCONCEPTOS_("51").Cap3 <> 0 Then
                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap3
                End If
            End If

            If mCONCEPTOS_("51A").Cap1 <> 0 Then
                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
            ElseIf mCONCEPTOS_("51A").Cap2 <> 0 Then
                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap2
            ElseIf mCONCEPTOS_("51A").Cap3 <> 0 Then
                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap3
            End If

        Catch ex As Exception
            ' The message includes the worker's key; totals assigned before the failure stay in
            ' the collection.
            MessageBox.Show("d_51_ISPT_SA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B as extra tax on concepts 30, 21, 29 and 08A whose Reglamento is 86. A 30-day
    ''' salary base is taxed alone and again with the concept's monthly share added; the rise in tax
    ''' divided by that share gives a rate, which is applied to the whole concept amount. The parts
    ''' are summed and floored at zero unless 51B was captured.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim V30 As Double
            Dim V30DiarioIsr As Double
            Dim V30Ieps As Double
            Dim V30IepsConsIsrMes As Double
            Dim V30IepsConsIsrAlta As Double
            Dim IsrMes1 As New CLS_IMPUESTOS
            Dim IepsMes1 As New CLS_IMPUESTOS
            Dim IepsMes As New CLS_IMPUESTOS

            Dim V21 As Double
            Dim V21Ieps As Double
            Dim V21IepsConsIsrMes As Double
            Dim V21IepsConsIsrAlta As Double

            Dim V29 As Double
            Dim V29Ieps As Double
            Dim V29IepsConsIsrMes As Double
            Dim V29IepsConsIsrAlta As Double

            Dim V08A As Double
            Dim V08AIeps As Double
            Dim V08AIepsConsIsrMes As Double
            Dim V08AIepsConsIsrAlta As Double

            V29IepsConsIsrAlta = 0
            V30IepsConsIsrAlta = 0
            V21IepsConsIsrAlta = 0
            ' Dias fixes both the salary base (daily salary times 30) and the monthly share
            ' (amount / 365 * 30) at 30 days, whatever the period's length.
            Dim Dias As Integer = 30

            'BASE OBTENIDA DESDE EL TRABAJADOR.
            V30DiarioIsr = mTRABAJADOR.SueldoDiario * Dias
            ' IsrMes1 holds the tax on salary alone; each branch subtracts its ISPT to isolate the
            ' tax that its concept adds.
            IsrMes1.CalculoReglamento113SinSubsEmp_(V30DiarioIsr)

            If mCOLLECTION_CONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B replaces only concept 30's part with Cap1, and the captured 51B
                ' total is set to Cap1 again at the end.
                If mCOLLECTION_CONCEPTOS("51B").Capturado = True Then
                    V30IepsConsIsrAlta = mCOLLECTION_CONCEPTOS("51B").Cap1
                Else
                    ' Example: daily salary 300 gives a base of 9000. Concept 30 of 7300 less 1300
                    ' exempt leaves 6000, with a share of 6000 / 365 * 30 ≈ 493.15. If the tax
                    ' rises from 800 to 900, the rate is 100 / 493.15 ≈ 0.2028, and the part is
                    ' 6000 * 0.2028 ≈ 1216.67.
                    V30 = (mCOLLECTION_CONCEPTOS("30").Total) - (mCOLLECTION_CONCEPTOS("EX30").Total)
                    V30Ieps = (V30 / 365) * Dias
                    V30IepsConsIsrMes = V30DiarioIsr + V30Ieps
                    IepsMes1.CalculoReglamento113SinSubsEmp_(V30IepsConsIsrMes)
                    Dim DifIesps As Double = (IepsMes1.ISPT - IsrMes1.ISPT)

                    ' The zero check guards the rate division when the concept has no taxable
                    ' amount.
                    If V30Ieps <> 0 Then
                        Dim V30IepsConsIsrPeridoFactor As Double = DifIesps / V30Ieps
                        V30IepsConsIsrAlta = V30 * V30IepsConsIsrPeridoFactor
                    Else
                        V30IepsConsIsrAlta = 0
                    End If

                    ' When 890Z or 590Z is captured with a nonzero Cap1, concept 30 contributes
                    ' nothing. This checks their Capturado and Cap1, not the Totals that
                    ' d_51D_AjusteAnualIspt writes.
                    If (mCOLLECTION_CONCEPTOS("890Z").Capturado Or mCOLLECTION_CONCEPTOS("590Z").Capturado) And (mCOLLECTION_CONCEPTOS("890Z").Cap1 <> 0 Or mCOLLECTION_CONCEPTOS("590Z").Cap1 <> 0) Then
                        V30IepsConsIsrAlta = 0
                    End If
                End If
            Else
                V30IepsConsIsrAlta = 0
            End If

            ' Same method as concept 30 with EX21 removed; 29 and 08A below use their whole totals
            ' with no exempt part subtracted.
            If mCOLLECTION_CONCEPTOS("21").Reglamento = 86 Then
                V21 = (mCOLLECTION_CONCEPTOS("21").Total) - (mCOLLECTION_CONCEPTOS("EX21").Total)
                V21Ieps = (V21 / 365) * Dias
                V21IepsConsIsrMes = V30DiarioIsr + V21Ieps
                ' IepsMes is shared by the 21, 29 and 08A branches; each branch runs the
                ' calculation on its own base before reading ISPT.
                IepsMes.CalculoReglamento113SinSubsEmp_(V21IepsConsIsrMes)
                Dim DifIesps As Double = (IepsMes.ISPT - IsrMes1.ISPT)

                If V21Ieps <> 0 Then
                    Dim V30IepsConsIsrPeridoFactor As Double = DifIesps / V21Ieps
                    V21IepsConsIsrAlta = V21 * V30IepsConsIsrPeridoFactor
                Else
                    V21IepsConsIsrAlta = 0
                End If
            Else
                V21IepsConsIsrAlta = 0
            End If

            If mCOLLECTION_CONCEPTOS("29").Reglamento = 86 Then
                V29 = (mCOLLECTION_CONCEPTOS("29").Total)
                V29Ieps = (V29 / 365) * Dias
                V29IepsConsIsrMes = V30DiarioIsr + V29Ieps
                IepsMes.CalculoReglamento113SinSubsEmp_(V29IepsConsIsrMes)
                Dim DifIesps As Double = (IepsMes.ISPT - IsrMes1.ISPT)

                If V29Ieps <> 0 Then
                    Dim V29IepsConsIsrPeridoFactor As Double = DifIesps / V29Ieps
                    V29IepsConsIsrAlta = V29 * V29IepsConsIsrPeridoFactor
                Else
                    V29IepsConsIsrAlta = 0
                End If
            Else
                V29IepsConsIsrAlta = 0
            End If

            If mCOLLECTION_CONCEPTOS("08A").Reglamento = 86 Then
                V08A = (mCOLLECTION_CONCEPTOS("08A").Total)
                V08AIeps = (V08A / 365) * Dias
                V08AIepsConsIsrMes = V30DiarioIsr + V08AIeps
                IepsMes.CalculoReglamento113SinSubsEmp_(V08AIepsConsIsrMes)
                Dim DifIesps As Double = (IepsMes.ISPT - IsrMes1.ISPT)

                If V08AIeps <> 0 Then
                    Dim V08AIepsConsIsrPeridoFactor As Double = DifIesps / V08AIeps
                    V08AIepsConsIsrAlta = V08A * V08AIepsConsIsrPeridoFactor
                Else
                    V08AIepsConsIsrAlta = 0
                End If
            Else
                V08AIepsConsIsrAlta = 0
            End If

            ' A negative sum is stored as 0, while a captured 51B keeps Cap1 as it is.
            If mCOLLECTION_CONCEPTOS("51B").Capturado = True Then
                mCOLLECTION_CONCEPTOS("51B").Total = mCOLLECTION_CONCEPTOS("51B").Cap1
            Else
                mCOLLECTION_CONCEPTOS("51B").Total = V30IepsConsIsrAlta + V21IepsConsIsrAlta + V29IepsConsIsrAlta + V08AIepsConsIsrAlta
                If mCOLLECTION_CONCEPTOS("51B").Total < 0 Then mCOLLECTION_CONCEPTOS("51B").Total = 0
            End If

            ' In a period flagged IsEspecial but not IsEspecial2, the regular tax entries are
            ' zeroed, including those d_51_ISPT_SA_ sets, so the zeroing holds only if this runs
            ' after that formula.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                mCOLLECTION_CONCEPTOS("51A").Total = 0
                mCOLLECTION_CONCEPTOS("51").Total = 0
                mCOLLECTION_CONCEPTOS("IMP1").Total = 0
                mCOLLECTION_CONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_RENVOTIX.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C as tax on the PGR3 amount at the worker's average monthly tax rate. When 51C is
    ''' captured, the first nonzero Cap value is used, or 0 if all are zero.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            '   a_isr_mes	CALCULA ISR CORRESPONDIENTE A UN MES
            '           1. dias_mes	CALCULA EL NUMERO DE DIAS DEL MES
            '           2. sueldo_aju1 = SD * DIAS_MES
            '           3. isr_p_pa	CALCULA EL ISR DEL SUELDO DEL MES
            '   p_pgr03	PERCEPCION GRAVADA DE GRATIFICACION ANUAL

            Dim DiasDelMes As Integer
            Dim VALOR_SB_G01 As Double

            Dim IsrMes As Double = 0
            Dim mIsrMes As New CLS_IMPUESTOS

            Dim mConceptoE = mCONCEPTOS("51C")
            If mConceptoE.Capturado Then
                If mConceptoE.Cap1 <> 0 Then
                    mConceptoE.Total = mConceptoE.Cap1
                ElseIf mConceptoE.Cap2 <> 0 Then
                    mConceptoE.Total = mConceptoE.Cap2
                ElseIf mConceptoE.Cap3 <> 0 Then
                    mConceptoE.Total = mConceptoE.Cap3
                Else
                    mConceptoE.Total = 0
                End If
            Else
                ' The month length comes from the period's start date, so a period starting in
                ' February uses 28 or 29 days.
                DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                VALOR_SB_G01 = mTRABAJADOR.SueldoDiario * DiasDelMes
                mIsrMes.CalculoReglamento113SinSubsEmp_(VALOR_SB_G01)
                ' IsrMes is an average rate, tax divided by base. Example: daily salary 300 in a
                ' 31-day month gives 9300; a tax of 930 gives 0.10, and PGR3 of 5000 yields 500 in
                ' 51C.
                IsrMes = mIsrMes.ISPT / VALOR_SB_G01

                Dim SUELDOBIMESTRAL As Double = mCONCEPTOS("PGR3").Total
                Dim ISRBIMESTRAL As Double = SUELDOBIMESTRAL * IsrMes

                ' A negative result is moved to 800 as a positive amount and 51C is set to 0; a
                ' zero or positive result goes to 51C and 800 is left untouched.
                If ISRBIMESTRAL < 0 Then
                    mCONCEPTOS("800").Total = ISRBIMESTRAL * -1
                    mConceptoE.Total = 0
                Else
                    mConceptoE.Total = ISRBIMESTRAL
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes a captured 51D amount into 890Z as its absolute value when negative, or into 590Z
    ''' when positive, then clears all 51D fields and its Capturado flag. Because of the clearing, a
    ''' second call in the same run does nothing. Example: Cap1 of -250 sets the 890Z Total to 250.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mConcepto = mCONCEPTOS("51D")
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    If mConcepto.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mConcepto.Cap1 * -1
                    ElseIf mConcepto.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mConcepto.Cap1
                    End If
                End If
                ' Clearing happens even when Cap1 is zero, so Cap2 and Cap3 are discarded without
                ' being routed.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                'Y limpiamos el concepto, porque al sumarlo debio ser llamado de menu.
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function

    'FORMULAS DE ISPT -----------------------------
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCOLLECION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado; when all
            ' three are zero, the existing total is kept.
            If mCOLLECION_CONCEPTOS("51B").Cap1 <> 0 Then
                mCOLLECION_CONCEPTOS("51B").Total = mCOLLECION_CONCEPTOS("51B").Cap1
            ElseIf mCOLLECION_CONCEPTOS("51B").Cap2 <> 0 Then
                mCOLLECION_CONCEPTOS("51B").Total = mCOLLECION_CONCEPTOS("51B").Cap2
            ElseIf mCOLLECION_CONCEPTOS("51B").Cap3 <> 0 Then
                mCOLLECION_CONCEPTOS("51B").Total = mCOLLECION_CONCEPTOS("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51C from captured Cap1, or, when it is not captured, from pending balances whose
    ''' concept key is 51C.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection, an uncaptured 51C is left unchanged.
                If Not mSALDOS Is Nothing Then
                    Dim mSaldo As CLS_SALDOS
                    Dim DifDA As Double
                    ' For each matching balance, the smaller of Descuento and Saldo is added to
                    ' the total and the remainder is stored in Saldo. Example: Saldo 1000 with
                    ' Descuento 300 adds 300 and leaves 700; Saldo 200 with Descuento 300 adds 200
                    ' and leaves 0.
                    For Each mSaldo In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            DifDA = (mSaldo.Saldo - mSaldo.Descuento)
                            ' The total is added to, not reset, so it builds on whatever 51C held
                            ' on entry and across several matches, while Saldo keeps only the last
                            ' match's remainder; IIf evaluates both arguments.
                            mCONCEPTOS("51C").Total += IIf(DifDA > 0, mSaldo.Descuento, mSaldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(DifDA > 0, DifDA, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function

    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCOLLECION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same first-nonzero Cap rule as 51B above, with no Capturado check; all zero leaves
            ' the 51E total as it is.
            If mCOLLECION_CONCEPTOS("51E").Cap1 <> 0 Then
                mCOLLECION_CONCEPTOS("51E").Total = mCOLLECION_CONCEPTOS("51E").Cap1
            ElseIf mCOLLECION_CONCEPTOS("51E").Cap2 <> 0 Then
                mCOLLECION_CONCEPTOS("51E").Total = mCOLLECION_CONCEPTOS("51E").Cap2
            ElseIf mCOLLECION_CONCEPTOS("51E").Cap3 <> 0 Then
                mCOLLECION_CONCEPTOS("51E").Total = mCOLLECION_CONCEPTOS("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1 even if it is zero; otherwise its total stays. Exento and Gravado
    ''' are cleared in both cases.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCOLLECION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECION_CONCEPTOS("51B").Capturado = True Then
                mCOLLECION_CONCEPTOS("51B").Total = mCOLLECION_CONCEPTOS("51B").Cap1
            End If

            mCOLLECION_CONCEPTOS("51B").Exento = 0
            mCOLLECION_CONCEPTOS("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule for 51C. d_51xx_REGLAMENTO_79_ and d_51C_AJUSTE_CREDITO_ also write this
    ''' total, so the order of these calls decides the final value.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCOLLECION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECION_CONCEPTOS("51C").Capturado = True Then
                mCOLLECION_CONCEPTOS("51C").Total = mCOLLECION_CONCEPTOS("51C").Cap1
            End If
            mCOLLECION_CONCEPTOS("51C").Exento = 0
            mCOLLECION_CONCEPTOS("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' d_51D_AjusteAnualIspt clears the Capturado flag of 51D, so if it runs first, this formula
    ''' leaves the total unchanged.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCOLLECION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECION_CONCEPTOS("51D").Capturado = True Then
                mCOLLECION_CONCEPTOS("51D").Total = mCOLLECION_CONCEPTOS("51D").Cap1
            End If
            mCOLLECION_CONCEPTOS("51D").Exento = 0
            mCOLLECION_CONCEPTOS("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51E takes Cap1 and its Exento and Gravado are cleared;
    ''' d_51E_ComplementoSubsidioEmpleo also writes this total.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCOLLECION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECION_CONCEPTOS("51E").Capturado = True Then
                mCOLLECION_CONCEPTOS("51E").Total = mCOLLECION_CONCEPTOS("51E").Cap1
            End If
            mCOLLECION_CONCEPTOS("51E").Exento = 0
            mCOLLECION_CONCEPTOS("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51G is always 01A times 0.1, with no capture check; example: 01A of 10000 gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim ISR_G08 As Double

            Dim SalesBaseTaxable As Double = mCONCEPTOS_("01A").Total

            ISR_G08 = SalesBaseTaxable * 0.1
            mCONCEPTOS_("51G").Total = ISR_G08

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51H takes Cap1, even zero; Exento and Gravado are cleared either way.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCOLLECION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECION_CONCEPTOS("51H").Capturado = True Then
                mCOLLECION_CONCEPTOS("51H").Total = mCOLLECION_CONCEPTOS("51H").Cap1
            End If
            mCOLLECION_CONCEPTOS("51H").Exento = 0
            mCOLLECION_CONCEPTOS("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51I takes Cap1, even zero; Exento and Gravado are cleared either way.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCOLLECION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECION_CONCEPTOS("51I").Capturado = True Then
                mCOLLECION_CONCEPTOS("51I").Total = mCOLLECION_CONCEPTOS("51I").Cap1
            End If
            mCOLLECION_CONCEPTOS("51I").Exento = 0
            mCOLLECION_CONCEPTOS("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 51J is not captured, it is 01A times 0.16 with the sign flipped; example: 01A of 10000
    ''' gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCOLLECION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECION_CONCEPTOS("51J").Capturado = True Then
                mCOLLECION_CONCEPTOS("51J").Total = mCOLLECION_CONCEPTOS("51J").Cap1
            Else
                mCOLLECION_CONCEPTOS("51J").Total = mCOLLECION_CONCEPTOS("01A").Total * 0.16 * -1
            End If
            mCOLLECION_CONCEPTOS("51J").Exento = 0
            mCOLLECION_CONCEPTOS("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 51F is not captured, it is two thirds of 51J with the sign flipped, so 51J must be
    ''' computed first; example: 51J of -1600 gives 1066.67.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCOLLECION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLLECION_CONCEPTOS("51F").Capturado = True Then
                mCOLLECION_CONCEPTOS("51F").Total = mCOLLECION_CONCEPTOS("51F").Cap1
            Else
                mCOLLECION_CONCEPTOS("51F").Total = mCOLLECION_CONCEPTOS("51J").Total / 3 * 2 * -1
            End If
            mCOLLECION_CONCEPTOS("51F").Exento = 0
            mCOLLECION_CONCEPTOS("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try
    End Function

#End Region

End Class
