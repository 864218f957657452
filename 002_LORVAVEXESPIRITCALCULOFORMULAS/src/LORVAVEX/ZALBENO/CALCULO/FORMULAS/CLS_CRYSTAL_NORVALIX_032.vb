' Computes payroll withholding concepts for one worker and period by reading and overwriting
' entries of the concept collection passed in. Entries are keyed by short codes such as PGR1,
' IMP1, 51 and 51A. The tax routines look up bracket rows through CLS_TABLAS_IMPUESTOS or
' CLS_IMPUESTOS and prorate the result by days. Most other routines copy a captured amount into
' Total: Cap1, then Cap2, then Cap3, with the first nonzero one used. Nothing is returned and
' every result lives in the collection, so call order matters where one method reads a total
' another writes, for example 51J before 51F. Each method traps any exception and shows it in a
' message box, so a failure leaves the concepts partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Imports System.Windows.Forms
Imports MINETRA.LORVAVEX.ZALBENO.PARSER.CALCULO.MODULES
Imports LORVAVEX.ZALBENO.MOD_EXTERNAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.MODULES
Imports LORVAVEX.ZALBENO.ENUMERACIONES
Imports MINETRA.LORVAVEX.ZALBENO.CALCULO.ALIAS.FUNCTIONS
Imports MINETRA.LORVAVEX.ZALBENO.CALCULO.MODULES
Imports MINETRA.LORVAVEX.ZALBENO._system.ENUMERACIONES

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the period's income tax (IMP1), the employment subsidy (SUBS) and its uncovered
    ''' part (SUBN), and the credit (CRED). It splits the net result into 51 when tax is owed and
    ''' 51A when the net is not positive. The taxable income PGR1 is scaled to a monthly base, each
    ''' table row is applied to that base, and each monthly amount is scaled back by DNOM plus DPEND
    ''' days over the monthly base days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' mTrab is kept so the error message can show the worker's Clave; it is assigned first in
        ' the Try block, before anything else can fail.
        Dim mTrab As CLS_TRABAJADORc
        'Dim Mconceptos As CLS_COLLECTION_CONCEPTOS
        Dim mTablaISR As System.Data.DataTable
        'Dim mPeriodo As CLS_PERIODO
        Dim dSalSinMin As Double

        Dim lDiasBaseISR As Double
        Dim mTablaISR113 As CLS_TABLAS_IMPUESTOS
        Dim mTablaISR114 As CLS_TABLAS_IMPUESTOS
        Dim mTablaISR115 As CLS_TABLAS_IMPUESTOS

        Dim lLimInf As Double
        Dim lCuotaFij As Double
        Dim lExcMargSup As Double
        Dim lExcedDoceAvos As Double
        Dim lExcedPeriodo As Double

        Dim lImpuesto As Double
        Dim lLimInfSubs As Double
        Dim lCuotaFijSubs As Double
        Dim lExcMargSupSubs As Double
        Dim lSubsidio As Double
        Dim lLimInfCred As Double
        Dim lCuotaFijCred As Double
        Dim lCredito As Double

        Dim lImpuestoNeto As Double

        Try

            mTrab = mTRABAJADOR
            ' Visual Basic names are case-insensitive, so Mconceptos and mPeriodo here are the
            ' mCONCEPTOS and mPERIODO parameters themselves, and these assignments leave them
            ' unchanged.
            Mconceptos = mCONCEPTOS
            mPeriodo = mPERIODO

            lDiasBaseISR = gPARAMS02.DiasProyecta
            ' The value taken from gPARAMS02.DiasProyecta is replaced here, so every proration in
            ' this method uses 30.4166 days as the monthly base.
            lDiasBaseISR = 30.4166

            ' With DNOM + DPEND equal to zero, the Double division gives Infinity or NaN, not an
            ' exception, so the base is set to zero before the table lookups.
            dSalSinMin = Mconceptos("PGR1").Total / (Mconceptos("DNOM").Total + Mconceptos("DPEND").Total) * lDiasBaseISR
            ' A nonzero captured amount replaces the PGR1 total itself, not just the local base,
            ' so anything reading PGR1 afterwards sees the captured value. Cap1 wins over Cap2 and
            ' Cap2 over Cap3, and this step does not check Capturado.
            If Mconceptos("PGR1").Cap1 <> 0 Then
                Mconceptos("PGR1").Total = Mconceptos("PGR1").Cap1
                dSalSinMin = Mconceptos("PGR1").Total / (Mconceptos("DNOM").Total + Mconceptos("DPEND").Total) * lDiasBaseISR
            ElseIf Mconceptos("PGR1").Cap2 <> 0 Then
                Mconceptos("PGR1").Total = Mconceptos("PGR1").Cap2
                dSalSinMin = Mconceptos("PGR1").Total / (Mconceptos("DNOM").Total + Mconceptos("DPEND").Total) * lDiasBaseISR
            ElseIf Mconceptos("PGR1").Cap3 <> 0 Then
                Mconceptos("PGR1").Total = Mconceptos("PGR1").Cap3
                dSalSinMin = Mconceptos("PGR1").Total / (Mconceptos("DNOM").Total + Mconceptos("DPEND").Total) * lDiasBaseISR
            End If
            If (Mconceptos("DNOM").Total + Mconceptos("DPEND").Total) = 0 Then dSalSinMin = 0

            ' All three table rows are chosen by the same monthly base, so tax, subsidy and credit
            ' come from brackets for the same income.
            mTablaISR113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dSalSinMin)
            'Tabla del SUBSIDIO
            mTablaISR114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dSalSinMin)
            'Tabla del CREDITO
            mTablaISR115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dSalSinMin)

            'ISR SIN SUBSIDIO
            lLimInf = mTablaISR113.LimiteInferior
            lCuotaFij = mTablaISR113.CuotaFija
            lExcMargSup = mTablaISR113.Excedente / 100.0
            ' Marginal part, traced with a hypothetical row of LimiteInferior 5000, CuotaFija 300
            ' and Excedente 10 percent: a base of 6083.32 gives (6083.32 - 5000) * 0.10 = 108.33,
            ' plus 300 = 408.33 for the month.
            lExcedDoceAvos = (dSalSinMin - lLimInf) * lExcMargSup
            lExcedPeriodo = lExcedDoceAvos + lCuotaFij

            ' Scales the monthly tax back to the days paid: 408.33 / 30.4166 * 15 = 201.37. With
            ' zero days the base was set to 0, so the result is zero.
            lImpuesto = lExcedPeriodo / lDiasBaseISR * (Mconceptos("DNOM").Total + Mconceptos("DPEND").Total)

            Mconceptos("IMP1").Total = lImpuesto

            ' A nonzero Cap1, Cap2 or Cap3 replaces the calculated tax only when the concept is
            ' marked Capturado, and that override then feeds the net calculation below.
            If Mconceptos("IMP1").Capturado Then
                If Mconceptos("IMP1").Cap1 <> 0 Then
                    Mconceptos("IMP1").Total = Mconceptos("IMP1").Cap1
                ElseIf Mconceptos("IMP1").Cap2 <> 0 Then
                    Mconceptos("IMP1").Total = Mconceptos("IMP1").Cap2
                ElseIf Mconceptos("IMP1").Cap3 <> 0 Then
                    Mconceptos("IMP1").Total = Mconceptos("IMP1").Cap3
                End If
            End If
            
            'SUBSIDIO
            lLimInfSubs = mTablaISR114.LimiteInferior
            lCuotaFijSubs = mTablaISR114.CuotaFija
            lExcMargSupSubs = mTablaISR114.Excedente / 100.0
            ' The subsidy applies two percentages together on the excess over the subsidy row's
            ' lower limit: the ISR table's marginal rate (lExcMargSup) and the subsidy table's own
            ' percentage. It then adds that row's fixed amount and multiplies by
            ' gPARAMS02.FactorSubcidio.
            lSubsidio = ((dSalSinMin - lLimInfSubs) * lExcMargSup * lExcMargSupSubs + lCuotaFijSubs) * gPARAMS02.FactorSubcidio
            Mconceptos("SUBS").Total = lSubsidio / lDiasBaseISR * (Mconceptos("DNOM").Total + Mconceptos("DPEND").Total)

            ' SUBN holds the same gross subsidy minus the factored part, prorated the same way, so
            ' SUBS plus SUBN equals the gross subsidy for the days. With a factor of 0.5 the two
            ' are equal.
            Mconceptos("SUBN").Total = ((dSalSinMin - lLimInfSubs) * lExcMargSup * lExcMargSupSubs + lCuotaFijSubs - lSubsidio) / lDiasBaseISR * (Mconceptos("DNOM").Total + Mconceptos("DPEND").Total)

            'CREDITO
            lCuotaFijCred = mTablaISR115.CuotaFija
            ' The credit is only the fixed amount of the credit row, prorated by days. A nonzero
            ' Cap1, Cap2 or Cap3 replaces it without checking Capturado.
            Mconceptos("CRED").Total = lCuotaFijCred / lDiasBaseISR * (Mconceptos("DNOM").Total + Mconceptos("DPEND").Total)
            If Mconceptos("CRED").Cap1 <> 0 Then
                Mconceptos("CRED").Total = Mconceptos("CRED").Cap1
            ElseIf Mconceptos("CRED").Cap2 <> 0 Then
                Mconceptos("CRED").Total = Mconceptos("CRED").Cap2
            ElseIf Mconceptos("CRED").Cap3 <> 0 Then
                Mconceptos("CRED").Total = Mconceptos("CRED").Cap3
            End If

            'ISR NETO
            lImpuestoNeto = Mconceptos("IMP1").Total - (Mconceptos("SUBS").Total + Mconceptos("CRED").Total)

            ' Net is IMP1 minus (SUBS + CRED). A positive net goes to 51; otherwise the net,
            ' negative or zero, is stored unchanged in 51A. Example: 201.37 - (150 + 80) = -28.63,
            ' so 51 is 0 and 51A is -28.63.
            If lImpuestoNeto > 0 Then
                Mconceptos("51").Total = lImpuestoNeto
                Mconceptos("51A").Total = 0
            Else
                Mconceptos("51").Total = 0
                Mconceptos("51A").Total = lImpuestoNeto
            End If

            ' Overriding 51 here does not touch 51A, so both can end nonzero when 51 is captured
            ' and the net was negative.
            If Mconceptos("51").Capturado Then
                If Mconceptos("51").Cap1 <> 0 Then
                    Mconceptos("51").Total = Mconceptos("51").Cap1
                ElseIf Mconceptos("51").Cap2 <> 0 Then
                    Mconceptos("51").Total = Mconceptos("51").Cap2
                ElseIf Mconceptos("51").Cap3 <> 0 Then
                    Mconceptos("51").Total = Mconceptos("51").Cap3
                End If
            End If

            ' 51A takes a captured amount without Capturado being checked, replacing whatever sign
            ' the net left in it.
            If Mconceptos("51A").Cap1 <> 0 Then
                Mconceptos("51A").Total = Mconceptos("51A").Cap1
            ElseIf Mconceptos("51A").Cap2 <> 0 Then
                Mconceptos("51A").Total = Mconceptos("51A").Cap2
            ElseIf Mconceptos("51A").Cap3 <> 0 Then
                Mconceptos("51A").Total = Mconceptos("51A").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Computes the 51B withholding for concepts 30, 08A, 21 and 29, each handled separately when
    ''' its Reglamento is REGLAMENTO_86. Each payment is spread over a year and its 30-day share is
    ''' added to a 30-day normal salary. The extra tax this causes, divided by the share, gives a
    ''' rate that is applied to the whole payment. The four parts are summed into 51B unless 51B is
    ''' captured.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Dim mConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto As CLS_CONCEPTO

        Dim lSueldoNormalPeriodo As Double
        Dim lSueldoNormalAnual As Double

        Dim lTotalGravado01 As Double
        Dim lCantidadRetener01 As Double
        Dim lTasa01 As Double

        Dim lTotalGravamen02a As Double
        Dim lTotalGravamen02b As Double
        Dim lIsrAnualSinGrav As Double
        Dim lIsrAnual As Double
        Dim lCantidadRetener02 As Double
        Dim lTasa02 As Double
        Dim lSueldoMACH As Double

        Dim lTotalGravamen08a As Double
        Dim lTotalGravamen08b As Double
        Dim lCantidadRetener08 As Double
        Dim lTasa08 As Double

        Dim lTotalGravamen21 As Double
        Dim lTotalGravamen21b As Double
        Dim lCantidadRetener21 As Double
        Dim lTasa21 As Double

        Dim lTotalGravamen29 As Double
        Dim lTotalGravamen29b As Double
        Dim lCantidadRetener29 As Double
        Dim lTasa29 As Double


        Dim lDiasPeriodo As Integer


        ' mISPT holds the tax on normal salary only and is computed once. The other instances are
        ' recomputed just before their ISPT is read, so mISPT08 can serve 08A, 21 and 29 in turn.
        Dim mISPT = New CLS_IMPUESTOS
        Dim mISPT02 = New CLS_IMPUESTOS
        Dim mISPT08 = New CLS_IMPUESTOS

        Try

            mConceptos = mCONCEPTOS

            'Se calcula sobre el Salario Real 

            lCantidadRetener29 = 0.0
            lCantidadRetener01 = 0.0
            lCantidadRetener21 = 0.0


            lDiasPeriodo = 30

            ' Example: a daily salary of 300 gives 9000 as the 30-day normal salary, whose tax is
            ' the baseline for every increment below.
            lSueldoNormalPeriodo = mTRABAJADOR.SueldoDiario * lDiasPeriodo
            mISPT.CalculoReglamento113SinSubsEmp_(lSueldoNormalPeriodo)

            If mConceptos("30").Reglamento = Tipo_Reglamento.REGLAMENTO_86 Then


                ' A captured 51B uses its Cap1 as concept 30's part directly. The final total
                ' below also takes Cap1 in that case, so 51B ends equal to Cap1 regardless of the
                ' other parts.
                If mConceptos("51B").Capturado Then
                    lCantidadRetener01 = mConceptos("51B").Cap1
                Else

                    lTotalGravado01 = mConceptos("30").Total - (mConceptos("EX30").Total)

                    ' Only the taxed part (30 minus its exempt EX30) is spread, for example 36500
                    ' / 365 * 30 = 3000 for the period.
                    lSueldoNormalAnual = lTotalGravado01 / 365 * lDiasPeriodo

                    lSueldoMACH = lSueldoNormalPeriodo + lSueldoNormalAnual

                    mISPT02.CalculoReglamento113SinSubsEmp_(lSueldoMACH)

                    ' Extra tax caused by adding the share. If ISPT on 12000 were 600 above ISPT
                    ' on 9000, the rate is 600 / 3000 = 0.2 and this part is 36500 * 0.2 = 7300.
                    lTotalGravamen02a = mISPT02.ISPT - mISPT.ISPT

                    ' A zero share would make the rate a division by zero, so the part is set to
                    ' zero instead.
                    If lSueldoNormalAnual <> 0 Then
                        lTasa02 = lTotalGravamen02a / lSueldoNormalAnual
                        lCantidadRetener01 = lTotalGravado01 * lTasa02
                    Else
                        lCantidadRetener01 = 0.0
                    End If


                    ' When 890Z or 590Z is captured and either has a nonzero Cap1, concept 30's
                    ' part is dropped. The 08A, 21 and 29 parts are unaffected.
                    If (mConceptos("890Z").Capturado Or mConceptos("590Z").Capturado) And ((mConceptos("890Z").Cap1 <> 0) Or (mConceptos("590Z").Cap1 <> 0)) Then
                        lCantidadRetener01 = 0
                    End If

                End If

            Else

                lCantidadRetener01 = 0.0

            End If


            '08A FONACOT
            If mConceptos("08A").Reglamento = Tipo_Reglamento.REGLAMENTO_86 Then
                ' 08A is spread whole, with no exempt part subtracted, unlike 30 and 21.
                lTotalGravamen08a = mConceptos("08A").Total
                lSueldoNormalAnual = lTotalGravamen08a / 365 * lDiasPeriodo

                lSueldoMACH = lSueldoNormalPeriodo + lSueldoNormalAnual

                mISPT08.CalculoReglamento113SinSubsEmp_(lSueldoMACH)

                lTotalGravamen08b = mISPT08.ISPT - mISPT.ISPT

                If lSueldoNormalAnual <> 0 Then
                    lTasa08 = lTotalGravamen08b / lSueldoNormalAnual
                    lCantidadRetener08 = lTotalGravamen08a * lTasa08
                Else
                    lCantidadRetener08 = 0.0
                End If

            Else

                lCantidadRetener08 = 0.0

            End If


            '21 PENSION ALIMICIA
            If mConceptos("21").Reglamento = Tipo_Reglamento.REGLAMENTO_86 Then

                ' 21 subtracts its exempt EX21 before spreading, as concept 30 does.
                lTotalGravamen21 = mConceptos("21").Total - mConceptos("EX21").Total
                lSueldoNormalAnual = lTotalGravamen21 / 365 * lDiasPeriodo

                lSueldoMACH = lSueldoNormalPeriodo + lSueldoNormalAnual

                mISPT08.CalculoReglamento113SinSubsEmp_(lSueldoMACH)

                lTotalGravamen21b = mISPT08.ISPT - mISPT.ISPT

                If lSueldoNormalAnual <> 0 Then
                    lTasa21 = lTotalGravamen21b / lSueldoNormalAnual
                    lCantidadRetener21 = lTotalGravamen21 * lTasa21
                Else
                    lCantidadRetener21 = 0.0
                End If

            Else

                lCantidadRetener21 = 0.0

            End If


            '29 RET INFONAVIT
            If mConceptos("29").Reglamento = Tipo_Reglamento.REGLAMENTO_86 Then

                ' 29 is spread whole, like 08A.
                lTotalGravamen29 = mConceptos("29").Total
                lSueldoNormalAnual = lTotalGravamen29 / 365 * lDiasPeriodo

                lSueldoMACH = lSueldoNormalPeriodo + lSueldoNormalAnual

                mISPT08.CalculoReglamento113SinSubsEmp_(lSueldoMACH)

                lTotalGravamen29b = mISPT08.ISPT - mISPT.ISPT

                If lSueldoNormalAnual <> 0 Then
                    lTasa29 = lTotalGravamen29b / lSueldoNormalAnual
                    lCantidadRetener29 = lTotalGravamen29 * lTasa29
                Else
                    lCantidadRetener29 = 0.0
                End If

            Else

                lCantidadRetener29 = 0.0

            End If


            'CANTIDAD A RETENER
            If mConceptos("51B").Capturado Then
                mConceptos("51B").Total = mConceptos("51B").Cap1
            Else
                ' Sum of the four parts, each zero when its concept is not under REGLAMENTO_86. A
                ' negative sum is floored at zero, while a captured Cap1 above is taken as is.
                mConceptos("51B").Total = lCantidadRetener01 + lCantidadRetener21 + lCantidadRetener29 + lCantidadRetener08
                If mConceptos("51B").Total < 0 Then
                    mConceptos("51B").Total = 0
                End If
            End If

            'Si es periodo especial, dar de BAJA los conceptos
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                ' In a period flagged IsEspecial but not IsEspecial2, the totals that
                ' d_51_ISPT_SA_ writes (51A, 51, IMP1, CRED) are cleared. This only has effect if
                ' that method already ran, and SUBS and SUBN are left as they are.
                mConceptos("51A").Total = 0
                mConceptos("51").Total = 0
                mConceptos("IMP1").Total = 0
                mConceptos("CRED").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_NORVALIX_032.d__REGLAMENTO_86_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Computes 51C as a withholding on PGR3, using the worker's effective tax rate on a full
    ''' calendar month of salary, unless 51C is captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mConcepto As CLS_CONCEPTO
        Dim lDiasDelMes As Integer
        Dim lSueldoTotalMes As Double
        Dim mISPT = New CLS_IMPUESTOS
        Dim lPorcentaje As Double = 0.0

        Try

            mConcepto = mCONCEPTOS("51C")

            ' A captured 51C takes the first nonzero of Cap1, Cap2 and Cap3, and otherwise becomes
            ' 0. A captured concept with no amounts therefore clears any earlier total.
            If mConcepto.Capturado Then

                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else

                ' The month comes from the period's FechaInicial, so its length, 28 to 31 days,
                ' changes the monthly salary and therefore the rate.
                lDiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                lSueldoTotalMes = mTRABAJADOR.SueldoDiario * lDiasDelMes

                mISPT.CalculoReglamento113SinSubsEmp_(lSueldoTotalMes)

                ' With a zero daily salary the rate stays 0, so 0 is stored in 51C.
                If lSueldoTotalMes <> 0 Then lPorcentaje = mISPT.ISPT / lSueldoTotalMes
                Dim lTotalPTU As Double
                Dim lTotalConcepto As Double


                lTotalPTU = mCONCEPTOS("PGR3").Total
                ' Example: a daily salary of 300 over 31 days is 9300. If its tax were 930 the
                ' rate is 0.10, and a PGR3 of 5000 gives 500 in 51C.
                lTotalConcepto = lTotalPTU * lPorcentaje

                'SI resulta negativo, se da de alta un concepto de SALDO A FAVOR del trabajador

                If lTotalConcepto < 0 Then

                    ' A negative result, possible only if the tax or PGR3 is negative, is moved as
                    ' a positive amount into concept 800 and 51C is set to zero. A result that is
                    ' not negative leaves 800 untouched.
                    mCONCEPTOS("800").Total = lTotalConcepto * -1
                    mConcepto.Total = 0

                Else
                    mConcepto.Total = lTotalConcepto
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Turns a captured 51D amount into another concept and then clears 51D. A negative Cap1 goes
    ''' as a positive amount into 890Z's Total and a positive one into 590Z's Total; for example,
    ''' Cap1 -1200 sets 890Z to 1200.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mConcepto As CLS_CONCEPTO

        Try

            mConcepto = mCONCEPTOS("51D")

            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    If mConcepto.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mConcepto.Cap1 * -1
                    ElseIf mConcepto.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mConcepto.Cap1
                    End If
                End If

                ' Clearing all amounts and Capturado makes a second run do nothing, and leaves
                ' d_51D_ISR_AJUSTE_ANUAL_ nothing to copy if it runs afterwards. Only Cap1 is
                ' moved; Cap2 and Cap3 are dropped here.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0

                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False

            End If


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into 51B's Total without checking Capturado.
    ''' When all three are zero, the total already in 51B, such as one from d_51x_REGLAMENTO_86_, is
    ''' kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Dim Mconceptos As CLS_COLLECTION_CONCEPTOS


        Try

            Mconceptos = mCONCEPTOS


            If Mconceptos("51B").Cap1 <> 0 Then
                Mconceptos("51B").Total = Mconceptos("51B").Cap1
            ElseIf Mconceptos("51B").Cap2 <> 0 Then
                Mconceptos("51B").Total = Mconceptos("51B").Cap2
            ElseIf Mconceptos("51B").Cap3 <> 0 Then
                Mconceptos("51B").Total = Mconceptos("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Fills 51C from a captured Cap1 or, when not captured, from the pending balances whose
    ''' ClaveConcepto is 51C.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim lSaldo As Double
        Dim oSAL1 As CLS_SALDOS


        Try


            If mCONCEPTOS("51C").Capturado Then

                ' Captured with a zero Cap1 sets 51C to zero; Cap2 and Cap3 are not consulted
                ' here.
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If

            Else

                ' With no balance collection nothing is added, and 51C keeps the total it already
                ' had.
                If mSALDOS IsNot Nothing Then
                    ' Each matching balance adds to 51C's Total with +=, so an amount already
                    ' there, for example from d_51xx_REGLAMENTO_79_, is kept. Several matching
                    ' balances are summed, but Saldo keeps only the last match's remainder.
                    For Each oSAL1 In mSALDOS
                        If oSAL1.ClaveConcepto = "51C" Then

                            ' Example: Saldo 1000 with Descuento 300 leaves 700, so 300 is added
                            ' and 700 stays pending. Saldo 200 with Descuento 300 gives -100, so
                            ' the whole 200 is added and the pending balance becomes 0.
                            lSaldo = oSAL1.Saldo - oSAL1.Descuento

                            mCONCEPTOS("51C").Total += IIf(lSaldo > 0, oSAL1.Descuento, oSAL1.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(lSaldo > 0, lSaldo, 0)

                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same first-nonzero capture rule as d_51B_AJUSTE_ISPT_, applied to 51E. With no captured
    ''' amount, 51E's total is unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                   , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Dim Mconceptos As CLS_COLLECTION_CONCEPTOS

        Try
            Mconceptos = mCONCEPTOS


            If Mconceptos("51E").Cap1 <> 0 Then
                Mconceptos("51E").Total = Mconceptos("51E").Cap1
            ElseIf Mconceptos("51E").Cap2 <> 0 Then
                Mconceptos("51E").Total = Mconceptos("51E").Cap2
            ElseIf Mconceptos("51E").Cap3 <> 0 Then
                Mconceptos("51E").Total = Mconceptos("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When 51B is captured only Cap1 is copied, so a zero Cap1 zeroes the total even if Cap2 or
    ''' Cap3 hold values. Exento and Gravado are reset to zero whether or not the concept is
    ''' captured, and Mconceptos here is the mCONCEPTOS parameter.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            'Dim Mconceptos = mCONCEPTOS

            If Mconceptos("51B").Capturado Then
                Mconceptos("51B").Total = Mconceptos("51B").Cap1
            End If

            Mconceptos("51B").Exento = 0
            Mconceptos("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern for 51C: Cap1 replaces Total only when captured, and Exento and Gravado are
    ''' always zeroed. When captured, running this after d_51C_AJUSTE_CREDITO_ replaces the
    ''' balance-based total.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            'Dim Mconceptos = mCONCEPTOS

            If Mconceptos("51C").Capturado Then
                Mconceptos("51C").Total = Mconceptos("51C").Cap1
            End If

            Mconceptos("51C").Exento = 0
            Mconceptos("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern for 51D. If d_51D_AjusteAnualIspt ran first it has cleared Capturado, so only
    ''' the zeroing of Exento and Gravado takes effect.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            'Dim Mconceptos = mCONCEPTOS

            If Mconceptos("51D").Capturado Then
                Mconceptos("51D").Total = Mconceptos("51D").Cap1
            End If

            Mconceptos("51D").Exento = 0
            Mconceptos("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern for 51E. Unlike d_51E_ComplementoSubsidioEmpleo, it requires Capturado and
    ''' reads only Cap1.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            'Dim Mconceptos = mCONCEPTOS

            If Mconceptos("51E").Capturado Then
                Mconceptos("51E").Total = Mconceptos("51E").Cap1
            End If

            Mconceptos("51E").Exento = 0
            Mconceptos("51E").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets 51G to 10 percent of 01A's total, so 10000 gives 1000. No captured amount overrides it,
    ''' and the worker, period and annual data do not affect the result.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mTrab As CLS_TRABAJADORc
        'Dim Mconceptos As CLS_COLLECTION_CONCEPTOS
        Dim mTablaISR As System.Data.DataTable
        ''Variables para el calculo
        'Dim mPeriodo As CLS_PERIODO
        Dim mANUAL As CLS_COLLECTION_CONCEPTOS

        Dim lSalPorDia As Double
        Dim lSalPorMes As Double
        Dim lIsptMes As Double
        Dim lExento As Double

        Dim lDiasBaseISR As Double
        Dim mTablaISR113 As CLS_TABLAS_IMPUESTOS
        Dim mTablaISR114 As CLS_TABLAS_IMPUESTOS
        Dim mTablaISR115 As CLS_TABLAS_IMPUESTOS

        Dim lLimInf As Double
        Dim lCuotaFij As Double
        Dim lExcMargSup As Double
        Dim lExcedDoceAvos As Double
        Dim lExcedPeriodo As Double

        Dim lImpuesto As Double
        Dim lLimInfSubs As Double
        Dim lCuotaFijSubs As Double
        Dim lExcMargSupSubs As Double
        Dim lSubsidio As Double
        Dim lLimInfCred As Double
        Dim lCuotaFijCred As Double
        Dim lCredito As Double

        Dim lImpuestoNeto As Double


        Try

            mTrab = mTRABAJADOR
            Mconceptos = mCONCEPTOS
            mPeriodo = mPERIODO
            mANUAL = mANUALES

            Dim importe As Double
            Dim importe10X100 As Double

            importe = Mconceptos("01A").Total
            importe10X100 = importe * 0.10

            Mconceptos("51G").Total = importe10X100

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same capture pattern for 51H: Cap1 is copied only when captured, and Exento and Gravado are
    ''' always zeroed.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            'Dim Mconceptos = mCONCEPTOS

            If Mconceptos("51H").Capturado Then
                Mconceptos("51H").Total = Mconceptos("51H").Cap1
            End If

            Mconceptos("51H").Exento = 0
            Mconceptos("51H").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same capture pattern for 51I: Cap1 is copied only when captured, and Exento and Gravado are
    ''' always zeroed.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                          , ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            'Dim Mconceptos = mCONCEPTOS

            If Mconceptos("51I").Capturado Then
                Mconceptos("51I").Total = Mconceptos("51I").Cap1
            End If

            Mconceptos("51I").Exento = 0
            Mconceptos("51I").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Without a capture, 51J is 16 percent of 01A stored as a negative amount, so an 01A of 10000
    ''' gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                          , ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            'Dim Mconceptos = mCONCEPTOS

            If Mconceptos("51J").Capturado Then
                Mconceptos("51J").Total = Mconceptos("51J").Cap1
            Else
                Mconceptos("51J").Total = Mconceptos("01A").Total * 0.16 * -1
            End If

            Mconceptos("51J").Exento = 0
            Mconceptos("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Without a capture, 51F is two thirds of 51J with the sign flipped, so a 51J of -1600 gives
    ''' 1066.67. It reads 51J's current total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first or an
    ''' earlier 51J value is used.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            'Dim Mconceptos = mCONCEPTOS

            If Mconceptos("51F").Capturado Then
                Mconceptos("51F").Total = Mconceptos("51F").Cap1
            Else
                Mconceptos("51F").Total = Mconceptos("51J").Total / 3 * 2 * -1
            End If

            Mconceptos("51F").Exento = 0
            Mconceptos("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try

    End Function

End Class
End Namespace
