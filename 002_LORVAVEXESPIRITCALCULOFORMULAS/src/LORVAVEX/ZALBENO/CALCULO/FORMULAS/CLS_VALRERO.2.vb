' Computes the tax, social-security and other payroll deduction concepts for one worker and
' period, writing results in place into the shared CLS_COLLECTION_CONCEPTOS, which is keyed by
' concept codes such as "PGR1", "IMP1", "51" or "52". Several functions read totals that others
' write, so call order matters: d_53A and d_53B add into "PGR1", which d_51_ISPT_SA_ then projects
' and taxes. d_51B_AJUSTE_ISPT_ can override what d_51x_REGLAMENTO_86_ stores in "51B", and d_55
' reads "51", "51A" and "52". Manual captures (Capturado with Cap1, Cap2, Cap3) replace computed
' totals, most often by taking the first nonzero of Cap1, Cap2 and Cap3. Every function catches
' its own exceptions and shows them in a message box without rethrowing, so a failure leaves the
' collection partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
#Region "IMPORTS"

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Data
Imports System.Math
Imports CFDI33
Imports System.Xml.Serialization

#End Region
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO


#Region "IMPUESTOS"


    ''' <summary>
    ''' Computes the period's income tax. It projects the taxable base "PGR1" to a month, looks up
    ''' the brackets in tables 113, 114 and 115, and derives tax "IMP1", subsidy "SUBS"/"SUBN" and
    ''' credit "CRED". Each is prorated back to the period's days. The net of tax minus subsidy and
    ''' credit lands in "51" when positive or in "51A" otherwise. It reads "PGR1", so anything that
    ''' adds to it must run first.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim P07 As Double
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim PCuota As Double
        Dim PLimInf As Double
        Dim PPorcExcedente As Double
        Dim Result As Double
        Dim PImpMens As Double
        Dim LimiteInferior As Double
        Dim PorcExcedente As Double
        Dim CuotaFija As Double
        Dim tLeyISPT As CLS_TABLAS_IMPUESTOS
        Dim tLeySubsidio As CLS_TABLAS_IMPUESTOS
        Dim tLeyCredito As CLS_TABLAS_IMPUESTOS
        Dim PLimInfSub As Double
        Dim PExced1 As Double
        Dim PImSubsid As Double
        Dim PCuotaSub As Double
        Dim pPERIODO As CLS_PERIODO
        Dim PCuota2 As Double
        Dim PMontoSubN As Double
        Dim PCredito As Double
        Dim mDiasPromedio As Double
        Dim PSubsidio As Double

        Dim mTrab As CLS_TRABAJADORc

        Try

            mTrab = mTRABAJADOR

            ' Asiganando valores de los oBjetos
            xCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO
            mDiasPromedio = gPARAMS02.DiasProyecta
            ' The fixed 30.4166 replaces the parameter read on the line above, so every monthly
            ' projection and proration in this method uses that constant.
            mDiasPromedio = 30.4166

            ' P07 is the number of days paid in the period. It is the divisor that projects
            ' amounts to a month and also the multiplier that brings monthly results back to the
            ' period.
            P07 = xCONCEPTOS.Item("DNOM").Total + xCONCEPTOS.Item("DPEND").Total

            ' PGR1 is projected to a month. For example 7,500 over 15 days gives 7,500 / 15 *
            ' 30.4166 = 15,208.30. With Double arithmetic, zero days gives Infinity or NaN here
            ' instead of an exception, so PImpMens is set to 0 below.
            PImpMens = (xCONCEPTOS.Item("PGR1").Total / P07) * mDiasPromedio
            ' A captured PGR1 amount (first nonzero of Cap1, Cap2, Cap3) is written back into the
            ' shared collection, so later readers see it, and the monthly base is recomputed from
            ' it.
            If xCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                xCONCEPTOS("PGR1").Total = xCONCEPTOS("PGR1").Cap1
                PImpMens = (xCONCEPTOS.Item("PGR1").Total / P07) * mDiasPromedio
            ElseIf xCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                xCONCEPTOS.Item("PGR1").Total = xCONCEPTOS.Item("PGR1").Cap2
                PImpMens = (xCONCEPTOS.Item("PGR1").Total / P07) * mDiasPromedio
            ElseIf xCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                xCONCEPTOS.Item("PGR1").Total = xCONCEPTOS.Item("PGR1").Cap3
                PImpMens = (xCONCEPTOS.Item("PGR1").Total / P07) * mDiasPromedio
            End If
            If P07 = 0 Then PImpMens = 0

            ' TABLAS DE IMPUESTOS
            tLeyISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PImpMens)
            ' All three tables are selected by the same projected monthly amount. Each row
            ' supplies LimiteInferior, CuotaFija and an Excedente percentage.
            tLeySubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PImpMens)
            tLeyCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PImpMens)

            'ISR
            PLimInf = tLeyISPT.LimiteInferior
            ' Tax is the fixed fee plus the bracket rate on the amount above the lower limit. For
            ' example, with a monthly base of 15,208.30 and a bracket of 10,000 / 1,000 / 20%, the
            ' result is 5,208.30 × 0.20 + 1,000 = 2,041.66.
            PCuota = tLeyISPT.CuotaFija
            PPorcExcedente = tLeyISPT.Excedente / 100
            Result = ((PImpMens - PLimInf) * PPorcExcedente) + PCuota
            ' The monthly tax is turned back into the period's share. Continuing the example,
            ' 2,041.66 / 30.4166 × 15 days is about 1,006.85.
            xCONCEPTOS.Item("IMP1").Total = (Result / mDiasPromedio) * P07

            ' IMP1 overrides apply only when the concept is flagged as captured. Otherwise the
            ' computed value stands.
            If xCONCEPTOS.Item("IMP1").Capturado Then
                If xCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                    xCONCEPTOS.Item("IMP1").Total = xCONCEPTOS.Item("IMP1").Cap1
                ElseIf xCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                    xCONCEPTOS.Item("IMP1").Total = xCONCEPTOS.Item("IMP1").Cap2
                ElseIf xCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                    xCONCEPTOS.Item("IMP1").Total = xCONCEPTOS.Item("IMP1").Cap3
                End If
            End If

            ' SUBSIDIO
            PLimInfSub = tLeySubsidio.LimiteInferior
            PCuotaSub = tLeySubsidio.CuotaFija
            PExced1 = tLeySubsidio.Excedente / 100
            ' The subsidy multiplies the ISR bracket rate (PPorcExcedente) by the subsidy table's
            ' own percentage, so it depends on both table rows.
            PSubsidio = ((PImpMens - PLimInfSub) * PPorcExcedente * PExced1) + PCuotaSub
            PImSubsid = PSubsidio * gPARAMS02.FactorSubcidio
            xCONCEPTOS.Item("SUBS").Total = (PImSubsid / mDiasPromedio) * P07
            PMontoSubN = (((PImpMens - PLimInfSub) * PPorcExcedente * PExced1) + PCuotaSub) - PImSubsid
            xCONCEPTOS.Item("SUBN").Total = (PMontoSubN / mDiasPromedio) * P07

            'CREDITO
            PCredito = tLeyCredito.CuotaFija
            ' The credit is not computed from a rate. It is table 115's fixed amount prorated by
            ' days, e.g. 300 / 30.4166 × 15 is about 147.95.
            xCONCEPTOS.Item("CRED").Total = (PCredito / mDiasPromedio) * P07

            ' Unlike IMP1, the CRED override does not check Capturado. Any nonzero capture
            ' replaces the computed credit.
            If xCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                xCONCEPTOS.Item("CRED").Total = xCONCEPTOS.Item("CRED").Cap1
            ElseIf xCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                xCONCEPTOS.Item("CRED").Total = xCONCEPTOS.Item("CRED").Cap2
            ElseIf xCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                xCONCEPTOS.Item("CRED").Total = xCONCEPTOS.Item("CRED").Cap3
            End If

            'No se calcula el credito... Se toma directamente de la TABLA 115 TABLA PARA EL CALCULO DEL CREDITO AL SALARIO


            PCuota2 = xCONCEPTOS.Item("IMP1").Total - (xCONCEPTOS.Item("SUBS").Total + xCONCEPTOS.Item("CRED").Total)

            ' This splits the net result by sign. For example, IMP1 1,006.85 with SUBS 200 and
            ' CRED 0 puts 806.85 in "51" and 0 in "51A". IMP1 100 with SUBS 150 puts 0 in "51" and
            ' -50 in "51A". Exactly zero goes to the "51A" branch.
            If PCuota2 > 0 Then
                xCONCEPTOS.Item("51").Total = PCuota2
                xCONCEPTOS.Item("51A").Total = 0
            Else
                xCONCEPTOS.Item("51").Total = 0
                xCONCEPTOS.Item("51A").Total = PCuota2
            End If


            ' A captured "51" replaces the net tax only when flagged as captured. "51A" below is
            ' overridden by any nonzero capture, with no flag check.
            If xCONCEPTOS.Item("51").Capturado Then
                If xCONCEPTOS.Item("51").Cap1 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xCONCEPTOS.Item("51").Cap1
                ElseIf xCONCEPTOS.Item("51").Cap2 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xCONCEPTOS.Item("51").Cap2
                ElseIf xCONCEPTOS.Item("51").Cap3 <> 0 Then
                    xCONCEPTOS.Item("51").Total = xCONCEPTOS.Item("51").Cap3
                End If
            End If

            If xCONCEPTOS.Item("51A").Cap1 <> 0 Then
                xCONCEPTOS.Item("51A").Total = xCONCEPTOS.Item("51A").Cap1
            ElseIf xCONCEPTOS.Item("51A").Cap2 <> 0 Then
                xCONCEPTOS.Item("51A").Total = xCONCEPTOS.Item("51A").Cap2
            ElseIf xCONCEPTOS.Item("51A").Cap3 <> 0 Then
                xCONCEPTOS.Item("51A").Total = xCONCEPTOS.Item("51A").Cap3
            End If

        Catch ex As Exception
            ' The message includes the worker key, so the failing worker can be identified when
            ' the run processes many workers.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTrab.Clave.Trim() & "): " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Computes the extra tax on the taxable part of concepts "30" and "21" when they are marked
    ''' Reglamento 86, and stores the sum in "51B". The taxable amount is prorated into a base of
    ''' daily wage × DiasProyecta. The resulting tax increase gives a marginal rate, and that rate
    ''' is applied to the whole taxable amount. For special periods that are not special2, it also
    ''' clears the regular tax concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PDias As Double
        Dim PBase As Double


        Dim PDif21 As Double
        Dim ISPT1 As New CLS_IMPUESTOS

        Dim PDif30 As Double
        Dim PDif As Double
        Dim PIsptX As Double
        Dim PIsptX2 As Double

        Dim ISPT2 As New CLS_IMPUESTOS
        Dim PISPTSobre30 As Double
        Dim PBase30 As Double

        Dim ISPT3 As New CLS_IMPUESTOS
        Dim PISPTSobre21 As Double
        Dim PBase21 As Double

        Try

            ' Asiganando valores de los oBjetos
            xCONCEPTOS = mCONCEPTOS


            PDias = gPARAMS02.DiasProyecta
            PBase = mTRABAJADOR.SueldoDiario * PDias

            ' ISPT1 is the reference tax on salary alone. Both premium calculations subtract it to
            ' isolate the tax caused by the premium.
            ISPT1.CalculoReglamento113_(PBase)

            '-------------- PRIMA DOMINICAL
            If xCONCEPTOS.Item("30").Reglamento = 86 Then

                ' A captured "51B" Cap1 takes priority. Next comes "51D" captured with Cap3 = 1,
                ' which d_51D_AjusteAnualIspt also inspects. When "51D" is captured with any other
                ' Cap3, PIsptX stays at its default of 0.
                If xCONCEPTOS.Item("51B").Capturado Then
                    PIsptX = xCONCEPTOS.Item("51B").Cap1
                ElseIf xCONCEPTOS.Item("51D").Capturado Then
                    If xCONCEPTOS.Item("51D").Cap3 = 1 Then
                        PIsptX = xCONCEPTOS.Item("51D").Cap1
                    End If
                Else
                    ' For example, a taxable amount of 3,650 with 30 projected days prorates to
                    ' 300. If the tax on the raised base grows by 60, the rate is 60 / 300 = 0.20,
                    ' and 0.20 × 3,650 = 730.
                    PDif30 = xCONCEPTOS.Item("30").Total - xCONCEPTOS.Item("EX30").Total
                    PISPTSobre30 = (PDif30 / 365) * PDias
                    PBase30 = PBase + PISPTSobre30

                    ISPT2.CalculoReglamento113_(PBase30)
                    PDif = ISPT2.ISPT - ISPT1.ISPT

                    ' The zero check avoids dividing by a zero prorated amount when the concept is
                    ' fully exempt or zero.
                    If PISPTSobre30 <> 0 Then
                        PIsptX = (PDif / PISPTSobre30) * PDif30

                    Else
                        PIsptX = 0
                    End If


                End If

            Else
                PIsptX = 0
            End If

            '-------------- VAC REGLAMENTO 86
            If xCONCEPTOS.Item("21").Reglamento = 86 Then
                PDif21 = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("EX21").Total
                ' The vacation branch prorates with a fixed 30.4 days instead of DiasProyecta.
                PISPTSobre21 = (PDif21 / 365) * 30.4
                PBase21 = PBase + PISPTSobre21

                ISPT3.CalculoReglamento113_(PBase21)
                PDif = ISPT3.ISPT - ISPT1.ISPT

                If PISPTSobre21 <> 0 Then
                    PIsptX2 = (PDif / PISPTSobre21) * PDif21

                Else
                    PIsptX2 = 0
                End If


            Else
                PIsptX2 = 0
            End If

            ' The result is always written, so a previous "51B" total is replaced even when
            ' neither concept applies (0 + 0).
            xCONCEPTOS.Item("51B").Total = PIsptX + PIsptX2


            ' In this kind of period the regular tax, net and credit are zeroed, so "51B" remains
            ' as the tax computed here.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then

                xCONCEPTOS.Item("51A").Total = 0
                xCONCEPTOS.Item("51").Total = 0
                xCONCEPTOS.Item("IMP1").Total = 0
                xCONCEPTOS.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86 : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills "51C" either from capture or by applying the effective tax rate of a full month's
    ''' salary to "PGR3". It must run before d_51C_AJUSTE_CREDITO_, which adds balance installments
    ''' on top of this total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim xConcepto As CLS_CONCEPTO : Dim Presult1 As Double
        Dim PDiasMes As Double = 0.0
        Dim PBase As Double
        Dim Prim01 As Double
        Dim IsptBaseS As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try

            xConcepto = mCONCEPTOS.Item("51C")

            '----------------- AJUSTE ISPT
            If xConcepto.Capturado Then
                ' When captured, the first nonzero of Cap1, Cap2, Cap3 is used, and 0 if all are
                ' zero.
                If xConcepto.Cap1 <> 0 Then
                    xConcepto.Total = xConcepto.Cap1
                ElseIf xConcepto.Cap2 <> 0 Then
                    xConcepto.Total = xConcepto.Cap2
                ElseIf xConcepto.Cap3 <> 0 Then
                    xConcepto.Total = xConcepto.Cap3
                Else
                    xConcepto.Total = 0
                End If
            Else
                ' The month is the one holding the period's start date, e.g. 31 days for a period
                ' starting in January.
                PDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                PBase = mTRABAJADOR.SueldoDiario * PDiasMes

                IsptBaseS.CalculoReglamento113_(PBase)
                ' PDiasMes is reused to hold the effective rate, tax / base. For example, with a
                ' daily wage of 500 over 31 days the base is 15,500. A tax of 2,000 gives a rate
                ' of about 0.129, so a PGR3 of 1,000 yields about 129.03. A zero wage makes this
                ' 0/0, which for Double is NaN, not an exception.
                PDiasMes = IsptBaseS.ISPT / PBase

                '----------------- AJUSTE CREDITO
                Prim01 = mCONCEPTOS.Item("PGR3").Total

                Presult1 = Prim01 * PDiasMes
                xConcepto.Total = Presult1

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets "51D" only when captured. With Cap3 = 0 the total is Cap1. Any other Cap3 sets a 0.01
    ''' total, and Cap3 = 1 is the flag that d_51x_REGLAMENTO_86_ reads to use Cap1 as the premium
    ''' tax instead.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim xConcepto = mCONCEPTOS.Item("51D")
            If xConcepto.Capturado Then
                If xConcepto.Cap3 = 0 Then

                    xConcepto.Total = xConcepto.Cap1
                Else
                    xConcepto.Total = 0.01
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first nonzero capture to "51B" regardless of the Capturado flag. If all three
    ''' are zero, the value left by d_51x_REGLAMENTO_86_ stays, so this must run after it.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS

            If xCONCEPTOS.Item("51B").Cap1 <> 0 Then
                xCONCEPTOS.Item("51B").Total = xCONCEPTOS.Item("51B").Cap1
            ElseIf xCONCEPTOS.Item("51B").Cap2 <> 0 Then
                xCONCEPTOS.Item("51B").Total = xCONCEPTOS.Item("51B").Cap2
            ElseIf xCONCEPTOS.Item("51B").Cap3 <> 0 Then
                xCONCEPTOS.Item("51B").Total = xCONCEPTOS.Item("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills "51C" from a captured Cap1 (0 if Cap1 is zero) or, when not captured, by deducting
    ''' installments from the worker's outstanding "51C" balances.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If

            Else

                '--------Programación del Crédito
                If Not mSALDOS Is Nothing Then
                    Dim xRes As Double
                    Dim xConcepto As CLS_CONCEPTO
                    ' Each matching balance row adds its installment, capped at the remaining
                    ' balance. For example, balance 500 with installment 200 adds 200 and leaves
                    ' 300, while balance 150 with installment 200 adds 150 and leaves 0. Because
                    ' of +=, the amount from d_51xx_REGLAMENTO_79_ is kept. With several rows,
                    ' Saldo ends with the last row's remainder.
                    For Each xx As CLS_SALDOS In mSALDOS
                        If xx.ClaveConcepto = "51C" Then
                            xRes = xx.Saldo - xx.Descuento
                            xConcepto = mCONCEPTOS.Item("51C")
                            xConcepto.Total += IIf(xRes > 0, xx.Descuento, xx.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(xRes > 0, xRes, 0)
                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Only captures set "51E" (first nonzero of Cap1, Cap2, Cap3). With no capture the total is
    ''' left as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim xCON01 As CLS_COLLECTION_CONCEPTOS

        Try

            xCON01 = mCONCEPTOS


            If xCON01("51E").Cap1 <> 0 Then
                xCON01("51E").Total = xCON01("51E").Cap1
            ElseIf xCON01("51E").Cap2 <> 0 Then
                xCON01("51E").Total = xCON01("51E").Cap2
            ElseIf xCON01("51E").Cap3 <> 0 Then
                xCON01("51E").Total = xCON01("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try


    End Function


#End Region

#Region "SEGURO SOCIAL"

    ''' <summary>
    ''' Computes the worker's social-security deduction "52" as the sum of five contributions. Each
    ''' contribution uses a rate from the newest row of dbPORCIMSS and a day count derived from the
    ''' period's concepts. A captured Cap1 replaces everything, and wages at or below the minimum
    ''' give 0.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim IDVM As Double     '    I-D-V-M	Incap	Ausen
        Dim mCON01 As CLS_COLLECTION_CONCEPTOS
        Dim xConcepto52 As CLS_CONCEPTO
        Dim mDIAST As Double
        Dim P06 As Double
        Dim IMSSR As Double
        Dim R84 As Double
        Dim FMask As Double
        Dim R85 As Double
        Dim xPeriodo As CLS_PERIODO
        Dim Renglon As System.Data.DataRow()
        Dim pRow As System.Data.DataRow
        Dim PCuota As Double
        Dim PCesantia As Double
        Dim PCuotaPat As Double
        Dim PCesantiaPat As Integer
        Dim PvejezPat As Integer
        Dim CoasC As Double
        Dim CoasP As Double
        Dim FAA227 As String
        Dim mTrab As CLS_TRABAJADORc


        Dim SMGDF As Double
        Dim UMA As Double
        Dim R79 As Double
        Dim DAUS As Double
        Dim AUS As Double

        'AGREGADO 2013
        Dim VaC As Double
        Dim Fonacot As Double
        Dim DPENDE As Double
        Dim IAUS As Double
        Dim GMO As Double

        Dim CSeguroE As Double
        Dim CSeguroya As Double
        Dim CsinRP As Double
        Dim CSeguroPat As Double
        Dim PMontoSSPat As Double


        Dim diasPromedio As Double

        Try
            ' Asiganando valores de los oBjetos
            xCONCEPTOS = mCONCEPTOS
            xPeriodo = mPERIODO
            mTrab = mTRABAJADOR
            mCON01 = mANUALES

            ' SMGDF and UMA both take UMA_Diario. The formulas below use SMGDF as the unit for the
            ' fee threshold and the wage caps.
            SMGDF = gPARAMS02.UMA_Diario
            UMA = gPARAMS02.UMA_Diario

            ' The day count of the period's starting month is used here only to detect 31-day
            ' months for FaltaEsp.
            diasPromedio = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            mDIAST = mCON01.Item("DAUS").AcumuladoMensual - mCON01.Item("DIASP").AcumuladoMensual

            mDIAST = mDIAST - (mCON01.Item("DIASM").AcumuladoMensual + mCON01.Item("DIAST").AcumuladoMensual)

            If P06 >= 7 Then mDIAST = mDIAST - 7 Else mDIAST = 0

            DAUS = xCONCEPTOS.Item("DAUS").Total


            Dim Dias_proyecta_DAUS = mDIAST + DAUS
            Dias_proyecta_DAUS = IIf(Dias_proyecta_DAUS < 0, 0, Dias_proyecta_DAUS)

            ' IDVM adds the paid and contributable day concepts. The variables below subtract
            ' incapacity and the DIASM/DIAST days. R79 and GMO also subtract DAUS absences, so the
            ' capped contributions are charged on fewer days than the others.
            IDVM = xCONCEPTOS.Item("DVIG").Total + xCONCEPTOS.Item("DVAC").Total + xCONCEPTOS.Item("DPEND").Total + xCONCEPTOS.Item("DIASC").Total + xCONCEPTOS.Item("SEPD").Total + xCONCEPTOS.Item("DFXV").Total + xCONCEPTOS.Item("DPXP").Total

            Dim FaltaEsp As Double = 0

            ' One extra day is counted in a 31-day month only when all of these hold: the category
            ' starts with "Q", the period closes the month, the worker type starts with "C", and
            ' PagoConfianza is on.
            If diasPromedio = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                FaltaEsp = 1
            End If

            xConcepto52 = mCONCEPTOS.Item("52")

            R85 = IDVM - (xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total)
            AUS = IDVM - (xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total)
            Fonacot = IDVM - (xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total)

            GMO = IDVM - DAUS - (xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total)

            R79 = IDVM - DAUS - (xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total)


            ' A capture ends the function before the minimum-wage check, so a captured amount
            ' applies even to minimum-wage workers.
            If xConcepto52.Capturado Then
                xConcepto52.Total = xConcepto52.Cap1
                Exit Function
            End If


            ' Workers earning the minimum wage or less get 0 and "52A" is left untouched.
            If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                xCONCEPTOS("52").Total = 0
                Exit Function
            End If

            FMask = (xCONCEPTOS.Item("DVAC").Total * xCONCEPTOS.Item("21").Total + xCONCEPTOS.Item("30").Total) / 365


            R84 = (xCONCEPTOS.Item("10").Total + xCONCEPTOS.Item("19").Total + xCONCEPTOS.Item("18").Total +
                   xCONCEPTOS.Item("17").Total + xCONCEPTOS.Item("45").Total) / IDVM

            IMSSR = mTrab.SueldoIntegrado

            ' The newest rate row dated on or before the period's start is used. With no row,
            ' every rate stays 0 and the dues come out 0.
            Renglon = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & xPeriodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

            If Renglon.Length > 0 Then
                pRow = Renglon(0)

                ' A null column counts as 0. PCesantiaPat and PvejezPat are declared Integer, so
                ' their column values are converted to whole numbers on assignment.
                PCuota = IIf(Not IsDBNull(pRow("cpt")), pRow("cpt"), 0)
                CoasC = IIf(Not IsDBNull(pRow("pdt")), pRow("pdt"), 0)
                PCesantia = IIf(Not IsDBNull(pRow("crpt")), pRow("crpt"), 0)
                CoasP = IIf(Not IsDBNull(pRow("ivt")), pRow("ivt"), 0)
                PCuotaPat = IIf(Not IsDBNull(pRow("cvt")), pRow("cvt"), 0)

                PCesantiaPat = IIf(Not IsDBNull(pRow("cvst")), pRow("cvst"), 0)
                PvejezPat = IIf(Not IsDBNull(pRow("ivst")), pRow("ivst"), 0)
            End If

            ' VaC includes the FaltaEsp extra day. In a "QUINCENAL" period with 15 or more
            ' incapacity/DIASM/DIAST days, that day is removed again, and negative counts are
            ' clamped to 0.
            VaC = xCONCEPTOS.Item("DVIG").Total + xCONCEPTOS.Item("DVAC").Total + xCONCEPTOS.Item("DPEND").Total + xCONCEPTOS.Item("DIASC").Total + xCONCEPTOS.Item("SEPD").Total + FaltaEsp + xCONCEPTOS.Item("DFXV").Total + xCONCEPTOS.Item("DPXP").Total
            DPENDE = xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total
            If xPeriodo.Categoria = "QUINCENAL" And DPENDE >= 15 Then VaC -= FaltaEsp
            IAUS = xCONCEPTOS.Item("DAUS").Total - DPENDE
            VaC = IIf(VaC <= 0, 0, VaC)
            DPENDE = IIf(DPENDE <= 0, 0, DPENDE)
            IAUS = IIf(IAUS <= 0, 0, IAUS)

            If Dias_proyecta_DAUS > 7 Then
            End If

            If VaC < DPENDE + IAUS Then
                DPENDE = 0
            End If


            ' Only the part of the integrated wage above three times SMGDF pays this rate. For
            ' example, wage 600, SMGDF 100 and a 0.4% rate over 15 days gives 300 × 0.004 × 15 =
            ' 18. Wages under the threshold give a negative value that is clamped to 0.
            CSeguroE = (IMSSR - SMGDF * 3) * (PCuota / 100) * AUS

            If CSeguroE < 0 Then
                CSeguroE = 0
            End If

            ' These two contributions apply their rates to the full integrated wage with no cap,
            ' over the AUS and Fonacot day counts, which are equal.
            CSeguroya = IMSSR * (CoasC / 100) * AUS
            CsinRP = IMSSR * (PCesantia / 100) * Fonacot

            ' PvejezPat acts as a cap in multiples of SMGDF. For example, with a cap of 25 and
            ' SMGDF 100, any integrated wage of 2,500 or more is charged as 2,500. The next block
            ' applies the same rule with PCesantiaPat.
            If mTrab.SueldoIntegrado >= PvejezPat * SMGDF Then
                CSeguroPat = SMGDF * PvejezPat * (CoasP / 100) * R79
            Else
                CSeguroPat = mTrab.SueldoIntegrado * (CoasP / 100) * R79
            End If

            If mTrab.SueldoIntegrado >= PCesantiaPat * SMGDF Then
                PMontoSSPat = SMGDF * PCesantiaPat * (PCuotaPat / 100) * R79
            Else
                PMontoSSPat = mTrab.SueldoIntegrado * (PCuotaPat / 100) * R79
            End If

            If CSeguroE < 0 Then
                CSeguroE = 0
            End If

            ' The five parts are summed into "52", and "52A" is reset to 0 on every computed path.
            xCONCEPTOS("52").Total = CSeguroE + CSeguroya + CsinRP + CSeguroPat + PMontoSSPat
            xCONCEPTOS("52A").Total = 0


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

        Return Nothing

    End Function


    ''' <summary>
    ''' Links "53" and "45". A captured Cap1 is written to both. Otherwise "53" copies the current
    ''' "45" total, so "45" must already be calculated.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            ' Asiganando valores de los oBjetos
            xCONCEPTOS = mCONCEPTOS
            If xCONCEPTOS.Item("53").Capturado Then
                xCONCEPTOS.Item("53").Total = xCONCEPTOS.Item("53").Cap1
                xCONCEPTOS.Item("45").Total = xCONCEPTOS.Item("53").Cap1
            Else
                'PRIMA DE DESP  CUADRAT QUINCEN
                xCONCEPTOS.Item("53").Total = xCONCEPTOS.Item("45").Total
            End If

        Catch ex As Exception

            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' The amount, captured or previous, is added to "PGR1" and marked fully taxable. Because it
    ''' uses +=, calling this twice in one run adds it twice, and it must run before d_51_ISPT_SA_
    ''' for the tax to include it.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            ' Asiganando valores de los oBjetos
            xCONCEPTOS = mCONCEPTOS


            '-----------------
            If xCONCEPTOS.Item("53A").Capturado Then
                xCONCEPTOS.Item("53A").Total = xCONCEPTOS.Item("53A").Cap1
            End If

            xCONCEPTOS.Item("PGR1").Total += xCONCEPTOS.Item("53A").Total

            xCONCEPTOS.Item("53A").Exento = 0
            xCONCEPTOS.Item("53A").Gravado = xCONCEPTOS.Item("53A").Total - xCONCEPTOS.Item("53A").Exento
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This works the same way as "53A": the amount is added once into "PGR1" before the tax
    ''' calculation and recorded as fully taxable (Exento 0).
    ''' </summary>
    Public Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            ' Asiganando valores de los oBjetos
            xCONCEPTOS = mCONCEPTOS
            '--------------
            If xCONCEPTOS.Item("53B").Capturado Then
                xCONCEPTOS.Item("53B").Total = xCONCEPTOS.Item("53B").Cap1
            End If


            xCONCEPTOS.Item("PGR1").Total += xCONCEPTOS.Item("53B").Total

            xCONCEPTOS.Item("53B").Exento = 0
            xCONCEPTOS.Item("53B").Gravado = xCONCEPTOS.Item("53B").Total - xCONCEPTOS.Item("53B").Exento
        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a capture sets "53C". Otherwise its total stays as it was.
    ''' </summary>
    Public Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            ' Asiganando valores de los oBjetos
            xCONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR


            If xCONCEPTOS.Item("53C").Capturado Then
                xCONCEPTOS.Item("53C").Total = xCONCEPTOS.Item("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors "42" into both "54" and "54A". A capture with a nonzero Cap1 replaces both. A
    ''' capture with Cap1 = 0 leaves both totals unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            ' Asiganando valores de los oBjetos
            xCONCEPTOS = mCONCEPTOS

            If xCONCEPTOS.Item("54").Capturado Then
                If xCONCEPTOS.Item("54").Cap1 <> 0 Then
                    xCONCEPTOS.Item("54").Total = xCONCEPTOS.Item("54").Cap1
                    xCONCEPTOS.Item("54A").Total = xCONCEPTOS.Item("54").Cap1
                End If
            Else
                xCONCEPTOS.Item("54").Total = xCONCEPTOS.Item("42").Total
                xCONCEPTOS.Item("54A").Total = xCONCEPTOS.Item("42").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1 when captured. Otherwise it loads the worker's basic kardex and asks
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia for the amount, passing perceptions "PERC", tax "51",
    ''' "51A" and social security "52". Those concepts must be final before this runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            ' Asiganando valores de los oBjetos
            xCONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim P01 As CLS_TRABAJADORc = mTRABAJADOR


            If xCONCEPTOS.Item("55").Capturado Then
                xCONCEPTOS.Item("55").Total = xCONCEPTOS.Item("55").Cap1
            Else
                P01.LoadKardexBasico()
                xCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(P01.ClaveCompania, P01.Clave, PERIODO.TipoNomina, PERIODO.Clave, xCONCEPTOS("PERC").Total, xCONCEPTOS("51").Total, xCONCEPTOS("51A").Total, xCONCEPTOS("52").Total, 0, 0, 0, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
End Namespace
