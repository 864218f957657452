Option Strict Off
Option Explicit On



Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports ZALBENO.PROCNSF.REGLAS.VB
Imports ZALBENO.DALC.VB
Imports System.Math
Imports System.Data.DataRow
Imports ZALBENO.MINETRA.VB

Imports System.Data
Imports System.Data.SqlClient

Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS.MOD_TABLAS


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Computes the period tax from PGR1 and PSGR and writes IMP1, CRED and SUBS, then nets them
    ''' into 51 or 51A. At month end (IsMesFin) it uses the real month total and subtracts what the
    ''' month already withheld. In other periods it projects income to DiasProyecta days and
    ''' prorates the monthly result back to the current days. Inside the nested With blocks the
    ''' innermost target is mANUALES, so every bare .Item reads month accumulations, while
    ''' mCONCEPTOS.Item reads current totals. The function returns no value; callers see only the
    ''' changed totals.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim mTA As Double '// Tope Anual
        Dim mTM As Double '// Tope Mensual
        Dim mT As Double
        Dim mCF As Double
        Dim [mE] As Double
        Dim mISPT As Double
        Dim mSUBS As CLS_SUBSIDIO
        Dim mSUBS_CAUSADO As Double
        Dim mCreditoMensual As Double

        Dim mISPT_DV As Double
        Dim mISPT_PERC As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            ' Projection length in days, taken from the global parameters; it is
                            ' the divisor for every proration in this method.
                            Dim mNDP As Double = gPARAMS02.DiasProyecta
                            Dim md As Double
                            Dim ma As Double
                            Dim md_calculo As Double
                            Dim dias_lic As Boolean
                            ' md counts the days paid in this period from five day concepts. ma
                            ' counts the same concepts accumulated earlier in the month (bare
                            ' .Item resolves to mANUALES). Their sum is the divisor for the
                            ' projection.
                            md = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("SEPD").Total
                            ma = .Item("DVIG").AcumuladoMensual + .Item("DPEND").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("DIASC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual

                            md_calculo = md + ma

                            ' Tax is only computed when current PGR1 is positive; otherwise IMP1,
                            ' SUBS and CRED are forced to zero and the netting below yields no
                            ' positive retention.
                            If mCONCEPTOS.Item("PGR1").Total > 0 Then

                                '' Acumulado de Percepciones Gravadas
                                If mPERIODO.IsMesFin Then
                                    ' At month end mTA is the real monthly taxable amount:
                                    ' accumulated plus current PGR1 and PSGR, with no projection.
                                    ' It is zero when the period has no paid days.
                                    mTA = IIf(md > 0, .Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + .Item("PSGR").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total, 0)
                                Else
                                    ' Outside month end, taxable income is projected to a full
                                    ' month. Example: accumulated 8,000 plus current 7,000 over
                                    ' md_calculo = 15 days (accumulated plus current), with
                                    ' DiasProyecta = 30, gives 15,000/15*30 = 30,000. When md is
                                    ' zero the result is 0, which avoids dividing by zero.
                                    mTA = IIf(md > 0, (.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + .Item("PSGR").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total) / md_calculo * mNDP, 0)
                                End If

                                ' A nonzero Cap1, Cap2 or Cap3 on PGR1, checked in that order and
                                ' without testing Capturado, replaces both the PGR1 total and mTA.
                                ' The tax is then computed on the captured amount exactly as
                                ' entered, with no projection.
                                If Not mCONCEPTOS.Item("PGR1").Cap1 = 0 Then
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                    mTA = mCONCEPTOS.Item("PGR1").Total
                                ElseIf Not mCONCEPTOS.Item("PGR1").Cap2 = 0 Then
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                                    mTA = mCONCEPTOS.Item("PGR1").Total
                                ElseIf Not mCONCEPTOS.Item("PGR1").Cap3 = 0 Then
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                                    mTA = mCONCEPTOS.Item("PGR1").Total
                                End If

                                ' Each table is chosen by mTA. mTAI supplies the bracket for the
                                ' tax and mTST supplies the fixed amount used for CRED.
                                Dim mTAI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTA)
                                Dim mTSE As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTA)
                                Dim mTST As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTA)

                                ' Excedente is stored as a percentage, so it is divided by 100 to
                                ' get the rate applied above the lower limit.
                                mT = mTAI.LimiteInferior
                                mCF = mTAI.CuotaFija
                                [mE] = mTAI.Excedente / 100

                                ' Bracket formula. Example: mTA 10,000, LimiteInferior 8,000,
                                ' Excedente 20 and CuotaFija 500 give (10,000 - 8,000) * 0.20 +
                                ' 500 = 900 for the month.
                                mISPT = (mTA - mT) * [mE] + mCF

                                ' At month end the IMP1 already withheld this month is subtracted,
                                ' so this run carries only the remainder, which can go negative.
                                ' Otherwise the monthly figure is scaled to the period's days: 900
                                ' / 30 * 15 = 450.
                                If mPERIODO.IsMesFin Then
                                    mISPT = mISPT - .Item("IMP1").AcumuladoMensual
                                Else
                                    mISPT = mISPT / mNDP * md
                                End If
                                mCONCEPTOS.Item("IMP1").Total = mISPT

                                ' A captured IMP1 overrides the computed tax with the first
                                ' nonzero of Cap1, Cap2, Cap3. If all three are zero, the computed
                                ' value stays.
                                If mCONCEPTOS.Item("IMP1").Capturado Then
                                    If Not mCONCEPTOS.Item("IMP1").Cap1 = 0 Then
                                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                                    ElseIf Not mCONCEPTOS.Item("IMP1").Cap2 = 0 Then
                                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap2
                                    ElseIf Not mCONCEPTOS.Item("IMP1").Cap3 = 0 Then
                                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap3
                                    End If
                                End If

                                ' SUBS is always zero on this path, so it adds nothing to the
                                ' netting below.
                                mCONCEPTOS.Item("SUBS").Total = 0

                                ' CRED follows the same pattern as IMP1: the monthly amount from
                                ' the table, less what the month accumulated at month end, or
                                ' prorated by md/DiasProyecta otherwise. Here the captured amounts
                                ' override without a Capturado test.
                                mCreditoMensual = mTST.CuotaFija
                                If mPERIODO.IsMesFin Then
                                    mCreditoMensual = mCreditoMensual - .Item("CRED").AcumuladoMensual
                                Else
                                    mCreditoMensual = mCreditoMensual / mNDP * md
                                End If
                                mCONCEPTOS.Item("CRED").Total = mCreditoMensual
                                If Not mCONCEPTOS.Item("CRED").Cap1 = 0 Then
                                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                                ElseIf Not mCONCEPTOS.Item("CRED").Cap2 = 0 Then
                                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap2
                                ElseIf Not mCONCEPTOS.Item("CRED").Cap3 = 0 Then
                                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap3
                                End If

                            Else

                                mCONCEPTOS.Item("IMP1").Total = 0
                                mCONCEPTOS.Item("SUBS").Total = 0
                                mCONCEPTOS.Item("CRED").Total = 0

                            End If

                            ' Net retention is IMP1 minus (SUBS + CRED). A positive result goes to
                            ' 51 and a negative one stays negative in 51A. A result of exactly
                            ' zero writes neither, so both keep the values they already had.
                            Dim mISPT_RET As Double = mCONCEPTOS.Item("IMP1").Total - (mCONCEPTOS.Item("SUBS").Total + mCONCEPTOS.Item("CRED").Total)
                            If mISPT_RET > 0 Then
                                mCONCEPTOS.Item("51").Total = mISPT_RET
                                mCONCEPTOS.Item("51A").Total = 0
                            ElseIf mISPT_RET < 0 Then
                                mCONCEPTOS.Item("51").Total = 0
                                mCONCEPTOS.Item("51A").Total = mISPT_RET
                            End If

                            '/' SI ES EL EL 2ª EN UN MES CON 2 NOMINAS Y PERCEPCION PROPORCIONAL
                            If mPERIODO.IsMesFin And mCONCEPTOS.Item("51A").Total < 0 Then
                                ' At month end a negative 51A is rescaled by the month's days over
                                ' DiasProyecta. Example: -300 with 10 accumulated DVIG days plus
                                ' md 15 and DiasProyecta 30 gives -300 / 30 * 25 = -250.
                                mCONCEPTOS.Item("51A").Total = (mCONCEPTOS.Item("51A").Total / mNDP) * (mANUALES.Item("DVIG").AcumuladoMensual + md)
                            End If

                            '' POSIBLE DEVOLUCION ISR
                            If mPERIODO.IsMesFin And mCONCEPTOS.Item("PERC").Total > 0 Then

                                ' Calendar days in the month of the period start; this is the
                                ' divisor for prorating CRED when a refund applies.
                                Dim mNumeroDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                ' Paid days add current DVIG, SEPD, DPEND and DVAC and subtract
                                ' DAUS and DINCAP, then add the same balance from the month's
                                ' earlier runs. Unlike md, DIASC is not counted here.
                                Dim mDiasPagados As Double = 0

                                ' DIAS PAGADOS ACTUAL
                                mDiasPagados += mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total
                                mDiasPagados -= mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DINCAP").Total

                                '/' SI ES EL EL 2ª EN UN MES CON 2 NOMINAS
                                mDiasPagados += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                mDiasPagados -= mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DINCAP").AcumuladoMensual

                                ' When the worker allows refunds and IMP1 came out negative, the
                                ' refund goes to 800 as a positive amount and 51 is cleared. 51A
                                ' becomes minus CRED prorated by paid days. Example: CRED 400 with
                                ' 31 paid days in a 31-day month gives 51A = -400.
                                If mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                                    mCONCEPTOS.Item("800").Total = mCONCEPTOS.Item("IMP1").Total * (-1)
                                    mCONCEPTOS.Item("51").Total = 0
                                    mCONCEPTOS.Item("51A").Total = (mCONCEPTOS.Item("CRED").Total / mNumeroDiasMes) * mDiasPagados * (-1)
                                    If mCONCEPTOS.Item("PERC").Total <= 0 Then
                                        mCONCEPTOS.Item("IMP1").Total = 0
                                        mCONCEPTOS.Item("CRED").Total = 0
                                        mCONCEPTOS.Item("800").Total = 0
                                    End If
                                ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                                    mCONCEPTOS.Item("IMP1").Total = 0
                                    mCONCEPTOS.Item("CRED").Total = 0
                                    mCONCEPTOS.Item("51").Total = 0
                                    mCONCEPTOS.Item("51A").Total = 0
                                End If

                            End If

                            ' A captured 51 clears 51A and takes the first nonzero capture. The
                            ' 51A block runs afterwards and clears 51, so when both are captured,
                            ' 51A prevails.
                            If mCONCEPTOS.Item("51").Capturado Then
                                mCONCEPTOS.Item("51A").Total = 0
                                If Not mCONCEPTOS.Item("51").Cap1 = 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                                ElseIf Not mCONCEPTOS.Item("51").Cap2 = 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                                ElseIf Not mCONCEPTOS.Item("51").Cap3 = 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                                End If
                            End If

                            If mCONCEPTOS.Item("51A").Capturado Then
                                mCONCEPTOS.Item("51").Total = 0
                                If Not mCONCEPTOS.Item("51A").Cap1 = 0 Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                                ElseIf Not mCONCEPTOS.Item("51A").Cap2 = 0 Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                                ElseIf Not mCONCEPTOS.Item("51A").Cap3 = 0 Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                                End If
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The worker's Clave is included so the failing record can be found. The exception is
            ' not rethrown, so totals written before the failure remain.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Spreads the month's tax evenly across the payroll runs still left in the month. Current PGR1
    ''' is multiplied by the remaining runs and added to the month's accumulation. The monthly tax
    ''' and credit are computed and reduced by what the month already carries, and the remainder is
    ''' divided by the remaining runs. Captures use only Cap1 for PGR1, IMP1 and CRED.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim mTA As Double '// Tope Anual
        Dim mTM As Double '// Tope Mensual
        Dim mT As Double
        Dim mCF As Double
        Dim [mE] As Double
        Dim mISPT As Double
        Dim mSUBS As CLS_SUBSIDIO
        Dim mSUBS_CAUSADO As Double
        Dim mCreditoMensual As Double

        Dim mISPT_DV As Double
        Dim mISPT_PERC As Double
        Dim mSecuencias As Integer

        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        With mANUALES

                            Dim md As Double
                            Dim ma As Double
                            Dim md_calculo As Double
                            Dim dias_lic As Boolean
                            ' Counts the current run and those still to come. Example: 4 runs in
                            ' the month with the current one second gives 4 - 2 + 1 = 3. The value
                            ' is clamped to 1 so it never multiplies by zero or a negative or
                            ' divides by zero.
                            mSecuencias = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                            If mSecuencias <= 0 Then
                                mSecuencias = 1
                            End If

                            ' A captured PGR1 becomes mTA directly from Cap1 with no projection.
                            ' Otherwise the month is projected, e.g. current 5,000 * 3 remaining
                            ' runs + 5,000 accumulated = 20,000.
                            If mCONCEPTOS.Item("PGR1").Capturado Then

                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                mTA = mCONCEPTOS.Item("PGR1").Total

                            Else

                                '' Acumulado de Percepciones Gravadas
                                mTA = mCONCEPTOS.Item("PGR1").Total * mSecuencias + .Item("PGR1").AcumuladoMensual

                            End If

                            ' The test uses PGR1's Total after any capture, so a captured zero
                            ' also skips the tax and zeroes IMP1, CRED and SUBS.
                            If mCONCEPTOS.Item("PGR1").Total > 0 Then

                                Dim mTAI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTA)
                                Dim mTSE As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTA)
                                Dim mTST As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTA)

                                ' Captured IMP1 takes Cap1 as the month's remaining tax. Otherwise
                                ' the bracket formula gives the full-month tax, and the IMP1
                                ' already accumulated this month is subtracted.
                                If mCONCEPTOS.Item("IMP1").Capturado Then
                                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                                Else

                                    mT = mTAI.LimiteInferior
                                    mCF = mTAI.CuotaFija
                                    [mE] = mTAI.Excedente / 100

                                    mISPT = (mTA - mT) * [mE] + mCF
                                    mCONCEPTOS.Item("IMP1").Total = mISPT - mANUALES.Item("IMP1").AcumuladoMensual

                                End If

                                ' CRED mirrors IMP1: Cap1 when captured, otherwise the table's
                                ' fixed amount less the month's accumulated CRED.
                                If mCONCEPTOS.Item("CRED").Capturado Then

                                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                                Else

                                    mCreditoMensual = mTST.CuotaFija

                                    mCONCEPTOS.Item("CRED").Total = mCreditoMensual - mANUALES.Item("CRED").AcumuladoMensual

                                End If

                                ' The division runs for captured and computed values alike, so a
                                ' captured IMP1 or CRED is also split. Example: 900 remaining over
                                ' 3 runs gives 300 per run.
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total / mSecuencias
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total / mSecuencias

                            Else

                                mCONCEPTOS.Item("IMP1").Total = 0
                                mCONCEPTOS.Item("CRED").Total = 0
                                mCONCEPTOS.Item("SUBS").Total = 0

                            End If

                            ' SUBS is not part of the netting here. A zero result writes neither
                            ' 51 nor 51A, leaving their previous values.
                            Dim mISPT_RET As Double = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                            If mISPT_RET > 0 Then
                                mCONCEPTOS.Item("51").Total = mISPT_RET
                                mCONCEPTOS.Item("51A").Total = 0
                            ElseIf mISPT_RET < 0 Then
                                mCONCEPTOS.Item("51").Total = 0
                                mCONCEPTOS.Item("51A").Total = mISPT_RET
                            End If

                            ' A captured 51 takes the first nonzero capture and then clears 51A.
                            ' The 51A block comes later and clears 51, so a 51A capture wins when
                            ' both are set.
                            If mCONCEPTOS.Item("51").Capturado Then
                                If Not mCONCEPTOS.Item("51").Cap1 = 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                                ElseIf Not mCONCEPTOS.Item("51").Cap2 = 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                                ElseIf Not mCONCEPTOS.Item("51").Cap3 = 0 Then
                                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                                End If
                                mCONCEPTOS.Item("51A").Total = 0
                            End If

                            If mCONCEPTOS.Item("51A").Capturado Then
                                If Not mCONCEPTOS.Item("51A").Cap1 = 0 Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                                ElseIf Not mCONCEPTOS.Item("51A").Cap2 = 0 Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                                ElseIf Not mCONCEPTOS.Item("51A").Cap3 = 0 Then
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                                End If
                                mCONCEPTOS.Item("51").Total = 0
                            End If

                        End With
                    End With

                End With

            End With

        Catch ex As Exception
            ' The error is shown with the worker's Clave and not rethrown, so earlier writes stay
            ' in place.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes all arguments, including Operacion, straight to CalculaISRNominaIncisoCMixto; every
    ''' effect on the concepts comes from that method. Its exceptions are caught here and shown
    ''' without the worker's key.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal Operacion As String)
        Try

            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For each of 31, 30, 31A and 21 whose Reglamento is 86, finds the tax attributable to the
    ''' payment and sums the results into 51B unless 51B is captured. It taxes a 30-day base salary,
    ''' then taxes the base plus the payment's 30-day share of a year. The difference divided by
    ''' that share is a rate, which is applied to the whole taxable payment. Example: SueldoDiario
    ''' 300 gives base 9,000. A payment of 3,650 has a share of 300; if the tax rises by 30, the
    ''' rate is 0.1 and the tax is 365.
    ''' </summary>
    Public Overridable Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mBase As Double
        ' mIMPTOK keeps the tax on the base for every difference. mIMPTO2 is reused for 31, 30 and
        ' 31A, and mIMPTO3 serves 21; each branch reads ISPT right after its own calculation call.
        Dim mIMPTOK As New CLS_IMPUESTOS
        Dim mIMPTO2 As New CLS_IMPUESTOS
        Dim mIMPTO3 As New CLS_IMPUESTOS

        '' Doce Meses menos Prima
        Dim mMontoR86 As Double
        Dim d51B_14 As Double

        Dim mTotal4 As Double
        Dim mTotal6 As Double
        Dim mTotal21 As Double
        Dim mTotalProp86 As Double

        Dim mMontoR86_1A As Double
        Dim mFactorDiario8 As Double
        Dim mPercepcionGravada21 As Double

        Dim mDiasPagados As Integer

        Try
            With mCONCEPTOS
                '' Numero de Dias del Mes 
                mDiasPagados = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The base always uses 30 days; the calendar count assigned just before is
                ' replaced.
                mDiasPagados = 30


                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '' BASE PASO 1
                mBase = mTRABAJADOR.SueldoDiario * mDiasPagados

                '' 1 ISPT Fecha 14ª + Prima por AA
                mIMPTOK.CalculoReglamento113SinSubsEmp_(mBase)

                '' PROPORCION POR AA MIXTA
                mTotalProp86 = 0
                ' Each total starts at zero, so a concept whose branch is skipped adds nothing to
                ' the sum for 51B.
                mTotal4 = 0
                mTotal21 = 0
                mTotal6 = 0

                '' EMPLEADO 31 AGUINALDO
                If mCONCEPTOS.Item("31").Reglamento = 86 And Not mCONCEPTOS.Item("31").Total = 0 Then

                    '' Aguinaldo 14 meses
                    d51B_14 = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total

                    '' 1A Monto del Reglamento 86 
                    mMontoR86 = d51B_14 / 365 * mDiasPagados

                    '' 1B Percepción GRAVADA
                    mPercepcionGravada21 = mBase + mMontoR86

                    '' 1C ISPT Percepcion Gravada
                    mIMPTO2.CalculoReglamento113SinSubsEmp_(mPercepcionGravada21)

                    '' 1D ISPT Propoción por reglamento
                    mMontoR86_1A = mIMPTO2.ISPT - mIMPTOK.ISPT

                    '' 1H Total de la Proporción
                    If Not mMontoR86 = 0 Then
                        ' Guards the rate division; with a zero monthly share the contribution is
                        ' zero.
                        mFactorDiario8 = mMontoR86_1A / mMontoR86
                        mTotalProp86 = mTotalProp86 + d51B_14 * mFactorDiario8
                    Else
                        mTotalProp86 = mTotalProp86 + 0
                    End If

                Else
                    mTotalProp86 = mTotalProp86 + 0
                End If


                ''C-86 EMPLEADO 30
                If mCONCEPTOS.Item("30").Reglamento = 86 Then

                    If mCONCEPTOS.Item("51B").Capturado Then

                        mTotal4 = mCONCEPTOS.Item("51B").Cap1

                    Else

                        '' Prima Vacacional 15 dias menos prima
                        d51B_14 = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                        '' 1A Monto del Reglamento 86 
                        mMontoR86 = d51B_14 / 365 * mDiasPagados

                        '' 1B Percepción GRAVADA
                        mPercepcionGravada21 = mBase + mMontoR86

                        '' 1C ISPT Percepcion Gravada
                        mIMPTO2.CalculoReglamento113SinSubsEmp_(mPercepcionGravada21)

                        '' 1D ISPT Propoción por reglamento
                        mMontoR86_1A = mIMPTO2.ISPT - mIMPTOK.ISPT

                        '' 1H Total de la Proporción
                        If Not mMontoR86 = 0 Then
                            mFactorDiario8 = mMontoR86_1A / mMontoR86
                            mTotal4 = d51B_14 * mFactorDiario8
                        Else
                            mTotal4 = 0
                        End If

                        ' When 890Z or 590Z is captured with a nonzero Cap1, the share for 30 is
                        ' dropped to zero.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (Not .Item("890Z").Cap1 = 0 Or Not .Item("590Z").Cap1 = 0) Then
                            mTotal4 = 0
                        End If

                    End If

                Else
                    mTotal4 = 0

                End If


                '' B-86 EMPLEADO 31A PRIMA VACACIONAL
                If mCONCEPTOS.Item("31A").Reglamento = 86 And Not mCONCEPTOS.Item("31A").Total = 0 Then

                    ' For 31A, a 51B capture comes first, then a 51D capture whose Cap1 is taken
                    ' as the amount. Only without either is the tax computed, and it uses the full
                    ' 31A total with no exempt part subtracted. This reads 51D before
                    ' d_51D_AjusteAnualIspt clears it.
                    If mCONCEPTOS.Item("51B").Capturado Then

                        mTotal6 = mCONCEPTOS.Item("51B").Cap1

                    Else

                        If mCONCEPTOS.Item("51D").Capturado Then

                            mTotal6 = mCONCEPTOS.Item("51D").Cap1   '' SE ASIGNA AJUSTE AL CALCULO

                        Else

                            '' Prima Vacacional 15 dias menos prima
                            d51B_14 = mCONCEPTOS.Item("31A").Total

                            '' 1A Monto del Reglamento 86 
                            mMontoR86 = d51B_14 / 365 * mDiasPagados

                            '' 1B Percepción GRAVADA
                            mPercepcionGravada21 = mBase + mMontoR86

                            '' 1C ISPT Percepcion Gravada
                            mIMPTO2.CalculoReglamento113SinSubsEmp_(mPercepcionGravada21)

                            '' 1D ISPT Propoción por reglamento
                            mMontoR86_1A = mIMPTO2.ISPT - mIMPTOK.ISPT

                            '' 1H Total de la Proporción
                            If Not mMontoR86 = 0 Then
                                mFactorDiario8 = mMontoR86_1A / mMontoR86
                                mTotal6 = d51B_14 * mFactorDiario8
                            Else
                                mTotal6 = 0
                            End If

                        End If

                    End If

                Else
                    mTotal6 = 0

                End If

                '' D-86 EMPLEADO 21 PRIMA DOMINICAL 
                If mCONCEPTOS.Item("21").Reglamento = 86 And Not mCONCEPTOS.Item("21").Total = 0 Then

                    If mCONCEPTOS.Item("51B").Capturado Then

                        mTotal21 = mCONCEPTOS.Item("51B").Cap1

                    Else

                        d51B_14 = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("EX21").Total

                        '' 1A Monto del Reglamento 86 
                        mMontoR86 = d51B_14 / 365 * mDiasPagados

                        '' 1B Percepción GRAVADA
                        mPercepcionGravada21 = mBase + mMontoR86

                        '' 1C ISPT Percepcion Gravada
                        mIMPTO3.CalculoReglamento113SinSubsEmp_(mPercepcionGravada21)

                        '' 1D ISPT Propoción por reglamento
                        mMontoR86_1A = mIMPTO3.ISPT - mIMPTOK.ISPT

                        '' 1H Total de la Proporción
                        If Not mMontoR86 = 0 Then
                            mFactorDiario8 = mMontoR86_1A / mMontoR86
                            mTotal21 = d51B_14 * mFactorDiario8
                        Else
                            mTotal21 = 0
                        End If

                    End If

                End If

                ' A captured 51B takes the first nonzero of Cap1, Cap2, Cap3; if all are zero, 51B
                ' keeps its existing Total. Otherwise 51B is the sum of the four shares.
                If mCONCEPTOS.Item("51B").Capturado Then

                    If Not mCONCEPTOS.Item("51B").Cap1 = 0 Then
                        mCONCEPTOS.Item("51B").Total = mCONCEPTOS.Item("51B").Cap1
                    ElseIf Not mCONCEPTOS.Item("51B").Cap2 = 0 Then
                        mCONCEPTOS.Item("51B").Total = mCONCEPTOS.Item("51B").Cap2
                    ElseIf Not mCONCEPTOS.Item("51B").Cap3 = 0 Then
                        mCONCEPTOS.Item("51B").Total = mCONCEPTOS.Item("51B").Cap3
                    End If

                Else

                    mCONCEPTOS.Item("51B").Total = mTotal4 + mTotal21 + mTotalProp86 + mTotal6

                End If

                ' In runs flagged IsEspecial but not IsEspecial2, the ordinary 51-family and its
                ' inputs are zeroed, leaving 51B as the only tax. This holds only if the ordinary
                ' tax calculation does not run afterwards.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    mCONCEPTOS.Item("51A").Total = 0
                    mCONCEPTOS.Item("51").Total = 0
                    mCONCEPTOS.Item("IMP1").Total = 0
                    mCONCEPTOS.Item("CRED").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies an effective rate to the PGR3 total and stores the result in 51C. The rate is the
    ''' tax on a monthly base divided by that base. The base is SueldoDiario times the calendar days
    ''' of the period's starting month. Example: base 9,000 taxed at 900 gives 10%, so PGR3 of 2,000
    ''' yields 200.
    ''' </summary>
    Public Overridable Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '' Numero de Dias del Mes 
                Dim mDiasPagados As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                '' BASE PASO 1
                Dim mBase As Double = mTRABAJADOR.SueldoDiario * mDiasPagados

                '' 1 ISPT Fecha 14ª + Prima por AA
                Dim mIMPTOK As New CLS_IMPUESTOS
                ' This uses CalculoReglamento113_, not the SinSubsEmp_ variant used for 51B;
                ' mIMPTOK.ISPT holds the result read next.
                mIMPTOK.CalculoReglamento113_(mBase)

                '' 2 Tasa Efectiva
                Dim mTasaEfectiva As Double = 0
                mTasaEfectiva = mIMPTOK.ISPT / mBase

                '' 3 Vacaciones Gravadas
                Dim mMontoBase79 As Double = .Item("PGR3").Total

                '' 4 Calculo Del ISPT
                Dim mIMPTO0 As Double = mMontoBase79 * mTasaEfectiva

                .Item("51C").Total = mIMPTO0

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Turns a captured 51D adjustment into a payment or a deduction, then consumes the capture. A
    ''' negative Cap1 becomes a positive 890Z total and a positive Cap1 becomes 590Z; for example,
    ''' -150 sets 890Z to 150. A zero Cap1 only clears. Without a capture nothing changes.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                       , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS.Item("51D")

            If mCONCEPTO.Capturado Then

                If Not mCONCEPTO.Cap1 = 0 Then

                    If mCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = mCONCEPTO.Cap1 * (-1)
                    ElseIf mCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = mCONCEPTO.Cap1
                    End If

                End If

                ' All 51D fields and its Capturado flag are reset. Any later call in the same run,
                ' including the 31A branch of the 51B calculation, no longer sees the adjustment.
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

    ''' <summary>
    ''' Computes the worker's social security contributions. 52 collects the
    ''' excess-over-three-salaries quota, the cash-benefit quota and the CRPT quota, and 52A
    ''' collects the capped IVT and CVT quotas. The rates come from the newest row of dbPORCIMSS
    ''' dated on or before the period start. The reference salary is UMA_Diario when the concept's
    ''' AplicaUma is "SI" and the minimum wage otherwise.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("52")
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR

                        ''---------------------------------------------------------------
                        ''  S5 IMSS OBRERO 
                        Dim mSalario_52 As Double
                        mSalario_52 = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim mCuotaExcedente As Double
                        Dim mCuotaPrestDinero As Double
                        Dim mCuotaIVT As Double
                        Dim mCuotaCVT As Double
                        Dim mCuotaGMP As Double

                        Dim mSalarioMixto52 As Double
                        mSalarioMixto52 = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Day totals are Doubles assigned to Integer under Option Strict Off, so
                        ' they are rounded to even (14.5 becomes 14) before use. The day factor
                        ' below is cotizable plus vacation days minus incapacity, DIASM and DIAST
                        ' days; IVT and CVT also subtract absences.
                        Dim mDiasCotizables As Integer = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total)      '' Dias Vigentes 
                        Dim mDiasV As Integer = (mCONCEPTOS.Item("DVAC").Total)
                        Dim mDiasI As Integer = mCONCEPTOS.Item("DINCAP").Total
                        Dim mDiasM As Integer = mCONCEPTOS.Item("DIASM").Total
                        Dim mDiasT As Integer = mCONCEPTOS.Item("DIAST").Total
                        Dim mDiasAusent As Integer = mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DIPE").Total

                        Dim mDiasPagados As Double
                        If mCONCEPTOS.Item("50").Capturado Then
                            mDiasPagados = .DiasTrabajados - mCONCEPTOS.Item("DVAC").Total - mCONCEPTOS.Item("DPXP").Total
                        Else
                            mDiasPagados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total + mCONCEPTOS.Item("DPXP").Total - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo
                        End If

                        ' A captured 52 takes Cap1 and skips the whole calculation, so 52A keeps
                        ' whatever Total it had.
                        If mCONCEPTO.Capturado Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else

                            Dim mPrimaVacacional As Double = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365

                            '(1.2) PRIMA DOMINICAL 
                            Dim mPrimaDominical As Double = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / .DiasTrabajados

                            '(1.4) Salario Promedio 
                            Dim mSalarioTrabajador As Double = .SueldoIntegrado

                            '*****************************************************************************
                            '' Obtiene Porcentaje de IMSS por concepto

                            Dim dr() As DataRow
                            Dim drTARI As DataRow = Nothing

                            Dim IMSS_PORC_CTE As Double
                            Dim IMSS_PORC_PDT As Double
                            Dim IMSS_PORC_CRPT As Double
                            Dim IMSS_PORC_IVT As Double
                            Dim IMSS_PORC_CVT As Double
                            Dim IMSS_PORC_TOPE_CVT As Integer
                            Dim IMSS_PORC_TOPE_IVT As Integer

                            ' The rate row used is the newest one dated on or before the period's
                            ' start date.
                            dr = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                            ' Null columns become zero. If no row is dated early enough, every
                            ' rate stays zero and every quota comes out zero.
                            If dr.Length > 0 Then
                                drTARI = dr(0)
                                IMSS_PORC_CTE = IIf(Not IsDBNull(drTARI.Item("cpt")), drTARI.Item("cpt"), 0)
                                IMSS_PORC_PDT = IIf(Not IsDBNull(drTARI.Item("pdt")), drTARI.Item("pdt"), 0)
                                IMSS_PORC_CRPT = IIf(Not IsDBNull(drTARI.Item("crpt")), drTARI.Item("crpt"), 0)
                                IMSS_PORC_IVT = IIf(Not IsDBNull(drTARI.Item("ivt")), drTARI.Item("ivt"), 0)
                                IMSS_PORC_CVT = IIf(Not IsDBNull(drTARI.Item("cvt")), drTARI.Item("cvt"), 0)

                                IMSS_PORC_TOPE_CVT = IIf(Not IsDBNull(drTARI.Item("cvst")), drTARI.Item("cvst"), 0)
                                IMSS_PORC_TOPE_IVT = IIf(Not IsDBNull(drTARI.Item("ivst")), drTARI.Item("ivst"), 0)

                            End If

                            '' Excedente de 3 salarios
                            mCuotaExcedente = (mSalarioTrabajador - mSalario_52 * 3) * (IMSS_PORC_CTE / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT))
                            ' Only the integrated salary above three reference salaries pays this
                            ' quota, so below that threshold it is clamped to zero. Example:
                            ' integrated 500, reference 100, rate 0.4 and 15 days give (500 - 300)
                            ' * 0.004 * 15 = 12.
                            If mCuotaExcedente < 0 Then
                                mCuotaExcedente = 0
                            End If

                            ' These two quotas apply their rates to the full integrated salary
                            ' over the same day factor as the excess quota.
                            mCuotaPrestDinero = mSalarioTrabajador * (IMSS_PORC_PDT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT))
                            mCuotaGMP = mSalarioTrabajador * (IMSS_PORC_CRPT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT))

                            '' Invalidez y vida con tope
                            If .SueldoIntegrado >= IMSS_PORC_TOPE_IVT * mSalario_52 Then
                                mCuotaIVT = mSalario_52 * IMSS_PORC_TOPE_IVT * (IMSS_PORC_IVT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT + mDiasAusent))
                            Else
                                mCuotaIVT = .SueldoIntegrado * (IMSS_PORC_IVT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT + mDiasAusent))
                            End If

                            '' Cesantia y vejez con tope
                            If .SueldoIntegrado >= IMSS_PORC_TOPE_CVT * mSalario_52 Then
                                mCuotaCVT = mSalario_52 * IMSS_PORC_TOPE_CVT * (IMSS_PORC_CVT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT + mDiasAusent))
                            Else
                                mCuotaCVT = .SueldoIntegrado * (IMSS_PORC_CVT / 100) * (mDiasCotizables + mDiasV - (mDiasI + mDiasM + mDiasT + mDiasAusent))
                            End If

                            If mCuotaExcedente < 0 Then
                                mCuotaExcedente = 0
                            End If

                            ' The three quotas not tied to absences form 52, and the two capped
                            ' quotas form 52A.
                            mCONCEPTO.Total = mCuotaExcedente + mCuotaPrestDinero + mCuotaGMP
                            mCONCEPTOS.Item("52A").Total = mCuotaIVT + mCuotaCVT

                            ' Workers whose daily salary, not the integrated one, is at or below
                            ' the minimum wage pay neither 52 nor 52A.
                            If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                                mCONCEPTO.Total = 0
                                mCONCEPTOS.Item("52A").Total = 0
                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is shown and not rethrown, so totals already written stay.
            MessageBox.Show("d_52_Imss : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets union dues in 53. A capture gives Cap1, or zero when Cap1 is zero. Otherwise, SA or SB
    ''' workers with positive PERC get the amount from the global parameters. In every other case
    ''' the existing Total is left unchanged rather than reset.
    ''' </summary>
    Public Overridable Function d_53_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then

                    If Not .Item("53").Cap1 = 0 Then
                        .Item("53").Total = .Item("53").Cap1
                    Else
                        .Item("53").Total = 0
                    End If

                Else
                    If mCONCEPTOS.Item("PERC").Total > 0 Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            .Item("53").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the union registration fee in 53A to SA or SB workers whose last movement is "A"
    ''' (compared case-insensitively). Either that movement date must fall within the period,
    ''' inclusive, or DPEND must be positive. A capture gives Cap1, or zero. When the conditions
    ''' fail, the existing Total is left unchanged.
    ''' </summary>
    Function d_53A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES

                    If mCONCEPTOS.Item("53A").Capturado Then

                        If Not mCONCEPTOS.Item("53A").Cap1 = 0 Then
                            mCONCEPTOS.Item("53A").Total = mCONCEPTOS.Item("53A").Cap1
                        Else
                            mCONCEPTOS.Item("53A").Total = 0
                        End If

                    Else
                        ' The Nothing test only guards the ToUpper call. Inside the last
                        ' parentheses And binds before Or, so the test reads (date within period)
                        ' Or (DPEND > 0).
                        If mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") _
                        And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or mCONCEPTOS.Item("DPEND").Total > 0) Then
                            mCONCEPTOS.Item("53A").Total = gPARAMS02.InscripcionSindical
                        End If
                    End If

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as the dues in 53 but writes 53B, and the uncaptured amount is the fixed 2.5
    ''' instead of a parameter. When no condition applies, the existing Total is kept.
    ''' </summary>
    Public Overridable Function d_53B_CUOTA_EXTRA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then

                    If Not .Item("53B").Cap1 = 0 Then
                        .Item("53B").Total = .Item("53B").Cap1
                    Else
                        .Item("53B").Total = 0
                    End If

                Else
                    If mCONCEPTOS.Item("PERC").Total > 0 Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            .Item("53B").Total = 2.5
                        End If
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
