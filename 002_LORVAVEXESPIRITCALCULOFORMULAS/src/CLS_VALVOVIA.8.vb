' Computes one worker's payroll income-tax concepts by reading and rewriting the Total of entries
' in the concept collection passed in, keyed by string codes such as "PGR1", "IMP1" and "51". The
' methods share no fields: their only shared state is that collection, plus the global gPARAMS02
' in the main tax routine. Most results follow the same pattern: compute a value, then let a
' manually captured Cap1, Cap2 or Cap3 replace it, with the first nonzero one winning. Each method
' with an "_R_" name repeats its twin on keys ending in "R". Call order matters, because the
' Reglamento 86 routines zero totals that d_51_ISPT_SA_ writes.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

' 16:Completa--La tablas de impuestos son correctas

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

#Region "Impuesto Sobre la Renta (ISPT)"

    ''' <summary>
    ''' Projects the period's taxable base to a monthly amount, looks up three tax tables for that
    ''' base, and prorates the monthly tax, subsidy and credit back to the period's days. It then
    ''' nets them into "51" (tax owed) or "51A" (negative balance). Any exception is shown in a
    ''' message box and swallowed. The function never assigns a return value, so it returns Nothing.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim RTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            RTRABAJADOR = mTRABAJADOR
            Dim RCONCEPTOS As CLS_COLLECTION_CONCEPTOS : RCONCEPTOS = mCONCEPTOS
            Dim RPERIODO As CLS_PERIODO : RPERIODO = mPERIODO

            Dim DiasProyecta As Double
            Dim DiasPeriodo As Double
            Dim BaseMensual As Double
            Dim TablaISPT As CLS_TABLAS_IMPUESTOS
            Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS
            Dim TablaCredito As CLS_TABLAS_IMPUESTOS
            Dim LimiteInferiorISPT As Double
            Dim CuotaFijaISPT As Double
            Dim PorcentajeExcedente As Double
            Dim ImpuestoMensual As Double
            Dim LimiteInferiorSubsidio As Double
            Dim CuotaFijaSubsidio As Double
            Dim PorcentajeSubsidio As Double
            Dim SubsidioMensual As Double
            Dim CreditoMensual As Double
            Dim ImpuestoNeto As Double

            DiasProyecta = gPARAMS02.DiasProyecta
            ' The value just read from gPARAMS02 is replaced, so every projection and proration in
            ' this method uses 30.4166 days.
            DiasProyecta = 30.4166
            ' Paid days plus pending days. If both are zero, the Double divisions below yield
            ' Infinity or NaN rather than raising an exception.
            DiasPeriodo = RCONCEPTOS("DNOM").Total + RCONCEPTOS("DPEND").Total
            ' Worked example: PGR1 Total of 1500 over 15 days gives 1500 / 15 * 30.4166 = 3041.66
            ' as the monthly base.
            BaseMensual = RCONCEPTOS("PGR1").Total / DiasPeriodo * DiasProyecta

            ' Unlike the IMP1 and "51" overrides below, this one does not check Capturado. A
            ' nonzero Cap replaces PGR1's Total in the collection itself, and the base is
            ' recomputed from it before the table lookups.
            If RCONCEPTOS("PGR1").Cap1 <> 0 Then
                RCONCEPTOS("PGR1").Total = RCONCEPTOS("PGR1").Cap1
                BaseMensual = RCONCEPTOS("PGR1").Total / DiasPeriodo * DiasProyecta
            ElseIf RCONCEPTOS("PGR1").Cap2 <> 0 Then
                RCONCEPTOS("PGR1").Total = RCONCEPTOS("PGR1").Cap2
                BaseMensual = RCONCEPTOS("PGR1").Total / DiasPeriodo * DiasProyecta
            ElseIf RCONCEPTOS("PGR1").Cap3 <> 0 Then
                RCONCEPTOS("PGR1").Total = RCONCEPTOS("PGR1").Cap3
                BaseMensual = RCONCEPTOS("PGR1").Total / DiasPeriodo * DiasProyecta
            End If

            ' All three table rows are chosen by the same projected base, so any override of PGR1
            ' above must happen before these lookups.
            TablaISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMensual)
            TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseMensual)
            TablaCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMensual)

            'ISPT
            LimiteInferiorISPT = TablaISPT.LimiteInferior
            CuotaFijaISPT = TablaISPT.CuotaFija
            PorcentajeExcedente = TablaISPT.Excedente / 100
            ' Marginal formula: the excess over the row's lower limit times the rate, plus the
            ' fixed fee. With base 3041.66, lower limit 2000, rate 10 and fee 100, the result is
            ' 1041.66 * 0.10 + 100 = 204.17.
            ImpuestoMensual = (BaseMensual - LimiteInferiorISPT) * PorcentajeExcedente + CuotaFijaISPT
            ' Prorated back to the period. Continuing the example, 204.17 / 30.4166 * 15 ≈ 100.68.
            RCONCEPTOS("IMP1").Total = ImpuestoMensual / DiasProyecta * DiasPeriodo

            ' The tax override applies only when IMP1 is flagged as captured, and only a nonzero
            ' Cap replaces the computed value.
            If RCONCEPTOS("IMP1").Capturado Then
                If RCONCEPTOS("IMP1").Cap1 <> 0 Then
                    RCONCEPTOS("IMP1").Total = RCONCEPTOS("IMP1").Cap1
                ElseIf RCONCEPTOS("IMP1").Cap2 <> 0 Then
                    RCONCEPTOS("IMP1").Total = RCONCEPTOS("IMP1").Cap2
                ElseIf RCONCEPTOS("IMP1").Cap3 <> 0 Then
                    RCONCEPTOS("IMP1").Total = RCONCEPTOS("IMP1").Cap3
                End If
            End If

            'Subsidio
            LimiteInferiorSubsidio = TablaSubsidio.LimiteInferior
            CuotaFijaSubsidio = TablaSubsidio.CuotaFija
            PorcentajeSubsidio = TablaSubsidio.Excedente / 100
            ' The subsidy formula uses the ISPT table's excess rate as well as the subsidy table's
            ' own rate. The whole amount is then scaled by gPARAMS02.FactorSubcidio.
            SubsidioMensual = ((BaseMensual - LimiteInferiorSubsidio) * PorcentajeExcedente * PorcentajeSubsidio + CuotaFijaSubsidio) * gPARAMS02.FactorSubcidio
            RCONCEPTOS("SUBS").Total = SubsidioMensual / DiasProyecta * DiasPeriodo
            ' SUBN receives the part of the raw subsidy that the factor removed, prorated the same
            ' way. For a raw monthly subsidy of 50 and a factor of 0.8, SUBS is based on 40 and
            ' SUBN on 10.
            RCONCEPTOS("SUBN").Total = ((BaseMensual - LimiteInferiorSubsidio) * PorcentajeExcedente * PorcentajeSubsidio + CuotaFijaSubsidio - SubsidioMensual) / DiasProyecta * DiasPeriodo

            'Credito al Salario
            CreditoMensual = TablaCredito.CuotaFija
            RCONCEPTOS("CRED").Total = CreditoMensual / DiasProyecta * DiasPeriodo

            If RCONCEPTOS("CRED").Cap1 <> 0 Then
                RCONCEPTOS("CRED").Total = RCONCEPTOS("CRED").Cap1
            ElseIf RCONCEPTOS("CRED").Cap2 <> 0 Then
                RCONCEPTOS("CRED").Total = RCONCEPTOS("CRED").Cap2
            ElseIf RCONCEPTOS("CRED").Cap3 <> 0 Then
                RCONCEPTOS("CRED").Total = RCONCEPTOS("CRED").Cap3
            End If

            ' Worked example: IMP1 100, SUBS 30 and CRED 80 give -10, so "51" becomes 0 and "51A"
            ' holds -10. A net of exactly zero also goes to the Else branch.
            ImpuestoNeto = RCONCEPTOS("IMP1").Total - (RCONCEPTOS("SUBS").Total + RCONCEPTOS("CRED").Total)
            If ImpuestoNeto > 0 Then
                RCONCEPTOS("51").Total = ImpuestoNeto
                RCONCEPTOS("51A").Total = 0
            Else
                RCONCEPTOS("51").Total = 0
                RCONCEPTOS("51A").Total = ImpuestoNeto
            End If

            If RCONCEPTOS("51").Capturado Then
                If RCONCEPTOS("51").Cap1 <> 0 Then
                    RCONCEPTOS("51").Total = RCONCEPTOS("51").Cap1
                ElseIf RCONCEPTOS("51").Cap2 <> 0 Then
                    RCONCEPTOS("51").Total = RCONCEPTOS("51").Cap2
                ElseIf RCONCEPTOS("51").Cap3 <> 0 Then
                    RCONCEPTOS("51").Total = RCONCEPTOS("51").Cap3
                End If
            End If

            ' The "51A" override has no Capturado check, so any nonzero Cap replaces the negative
            ' balance.
            If RCONCEPTOS("51A").Cap1 <> 0 Then
                RCONCEPTOS("51A").Total = RCONCEPTOS("51A").Cap1
            ElseIf RCONCEPTOS("51A").Cap2 <> 0 Then
                RCONCEPTOS("51A").Total = RCONCEPTOS("51A").Cap2
            ElseIf RCONCEPTOS("51A").Cap3 <> 0 Then
                RCONCEPTOS("51A").Total = RCONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & RTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

#End Region


#Region "Reglamento "

    ''' <summary>
    ''' Computes the extra tax on the yearly amounts of concepts "30" and "21" when their Reglamento
    ''' is 86. It spreads each amount over a 30-day month and measures the rise in ISPT on a 30-day
    ''' salary. The rate that results is applied to the whole taxable amount, and the sum is stored
    ''' in "51B".
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RCONCEPTOS As CLS_COLLECTION_CONCEPTOS : RCONCEPTOS = mCONCEPTOS
            Dim DíasDelMes As Integer : DíasDelMes = 30

            Dim GRAVABLE1 As Double
            Dim GRAVABLE2 As Double
            Dim AGUINALDO As Double
            Dim VAC1 As Double
            Dim VAC2 As Double
            Dim VALOR As Double, VALOR2 As Double
            Dim TOTAL As Double, TOTAL2 As Double, prima As Double

            Dim SueldoMensual As Double
            Dim DatosTabla1 As New CLS_IMPUESTOS
            Dim DatosTabla1G1 As New CLS_IMPUESTOS
            Dim DatosTabla1G2 As New CLS_IMPUESTOS

            ' The monthly salary is always 30 days of SueldoDiario here, whatever the calendar
            ' month. DatosTabla1 keeps the tax on that salary alone as the baseline for both
            ' concepts.
            SueldoMensual = mTRABAJADOR.SueldoDiario * DíasDelMes
            Call DatosTabla1.CalculoReglamento113_(SueldoMensual)
            '1-CONCEPTO "30"

            'BONIFICACION - EXENTO SUELDO
            If RCONCEPTOS("30").Reglamento = 86 Then
                ' Precedence: a captured "51B" supplies VAC1 from its Cap1. Otherwise a captured
                ' "51D" supplies VAC1 only when its Cap3 is 1. Otherwise the value is computed. If
                ' "51D" is captured with any other Cap3, VAC1 stays at its default of 0.
                If RCONCEPTOS("51B").Capturado Then
                    VAC1 = RCONCEPTOS("51B").Cap1
                ElseIf RCONCEPTOS("51D").Capturado Then
                    'Correcion
                    If RCONCEPTOS("51D").Cap3 = 1 Then VAC1 = RCONCEPTOS("51D").Cap1
                Else
                    ' The taxable part is the concept's Total minus its exempt companion "EX30".
                    GRAVABLE1 = RCONCEPTOS("30").Total - RCONCEPTOS("EX30").Total
                    prima = (GRAVABLE1 / 365) * DíasDelMes
                    TOTAL = SueldoMensual + prima
                    DatosTabla1G1.CalculoReglamento113_(TOTAL)
                    ' Worked example: a taxable 3650 gives a monthly share of 3650 / 365 * 30 =
                    ' 300. If ISPT rises by 30, the rate is 30 / 300 = 0.10 and VAC1 = 3650 * 0.10
                    ' = 365.
                    VALOR = DatosTabla1G1.ISPT - DatosTabla1.ISPT
                    ' This guard avoids dividing by a zero monthly share. A zero taxable amount
                    ' yields no extra tax.
                    If prima <> 0 Then
                        VALOR2 = VALOR / prima
                        VAC1 = GRAVABLE1 * VALOR2
                    Else
                        VAC1 = 0
                    End If
                End If

            Else
                VAC1 = 0
            End If

            '2-CONCEPTO "21" AGUINALDO, EXENTO AGUINALDO
            If RCONCEPTOS("21").Reglamento = 86 Then
                ' The same calculation is applied to "21" minus "EX21". This part has no captured
                ' override.
                GRAVABLE2 = RCONCEPTOS("21").Total - RCONCEPTOS("EX21").Total
                AGUINALDO = (GRAVABLE2 / 365) * DíasDelMes
                TOTAL2 = SueldoMensual + AGUINALDO
                DatosTabla1G2.CalculoReglamento113_(TOTAL2)
                VALOR = DatosTabla1G2.ISPT - DatosTabla1.ISPT
                If AGUINALDO <> 0 Then
                    VALOR2 = VALOR / AGUINALDO
                    VAC2 = GRAVABLE2 * VALOR2
                Else
                    VAC2 = 0
                End If
            Else
                VAC2 = 0
            End If

            RCONCEPTOS("51B").Total = VAC1 + VAC2
            ' In a period marked IsEspecial but not IsEspecial2, the regular tax totals are
            ' cleared. If d_51_ISPT_SA_ runs after this method, it will rewrite them.
            If (mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False) Then
                RCONCEPTOS("51A").Total = 0
                RCONCEPTOS("51").Total = 0
                RCONCEPTOS("IMP1").Total = 0
                RCONCEPTOS("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_VALVOVIA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors d_51x_REGLAMENTO_86_ on the R keys ("30R", "21R", "51BR", "51DR"). Unlike that
    ''' method, it uses the concepts' full Totals without subtracting any exempt amount.
    ''' </summary>
    Public Function d_51x_R_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RCONCEPTOS As CLS_COLLECTION_CONCEPTOS : RCONCEPTOS = mCONCEPTOS


            Dim DíasDelMes As Integer : DíasDelMes = 30

            Dim GRAVABLE1 As Double
            Dim GRAVABLE2 As Double
            Dim AGUINALDO As Double
            Dim VAC1 As Double
            Dim VAC2 As Double
            Dim VALOR As Double, VALOR2 As Double
            Dim TOTAL As Double, TOTAL2 As Double, prima As Double

            Dim SueldoMensual As Double
            Dim DatosTabla1 As New CLS_IMPUESTOS
            Dim DatosTabla1G1 As New CLS_IMPUESTOS
            Dim DatosTabla1G2 As New CLS_IMPUESTOS

            SueldoMensual = mTRABAJADOR.SueldoDiario * DíasDelMes
            DatosTabla1.CalculoReglamento113_(SueldoMensual)
            '1-CONCEPTO "30R"

            'BONIFICACION - EXENTO SUELDO
            If RCONCEPTOS("30R").Reglamento = 86 Then
                If RCONCEPTOS("51BR").Capturado Then
                    VAC1 = RCONCEPTOS("51BR").Cap1
                ElseIf RCONCEPTOS("51DR").Capturado Then
                    'Correcion
                    If RCONCEPTOS("51DR").Cap3 = 1 Then VAC1 = RCONCEPTOS("51DR").Cap1
                Else
                    ' The whole "30R" Total is treated as taxable, because no exempt concept is
                    ' subtracted here.
                    GRAVABLE1 = RCONCEPTOS("30R").Total
                    prima = (GRAVABLE1 / 365) * DíasDelMes
                    TOTAL = SueldoMensual + prima
                    DatosTabla1G1.CalculoReglamento113_(TOTAL)
                    VALOR = DatosTabla1G1.ISPT - DatosTabla1.ISPT
                    If prima <> 0 Then
                        VALOR2 = VALOR / prima
                        VAC1 = GRAVABLE1 * VALOR2
                    Else
                        VAC1 = 0
                    End If
                End If

            Else
                VAC1 = 0
            End If

            '2-CONCEPTO "21R" AGUINALDO, EXENTO AGUINALDO
            If RCONCEPTOS("21R").Reglamento = 86 Then
                GRAVABLE2 = RCONCEPTOS("21R").Total
                AGUINALDO = (GRAVABLE2 / 365) * DíasDelMes
                TOTAL2 = SueldoMensual + AGUINALDO
                DatosTabla1G2.CalculoReglamento113_(TOTAL2)
                VALOR = DatosTabla1G2.ISPT - DatosTabla1.ISPT
                If AGUINALDO <> 0 Then
                    VALOR2 = VALOR / AGUINALDO
                    VAC2 = GRAVABLE2 * VALOR2
                Else
                    VAC2 = 0
                End If
            Else
                VAC2 = 0
            End If



            ' As in the non-R version, the sum always overwrites "51BR", and special periods clear
            ' the R tax totals.
            RCONCEPTOS("51BR").Total = VAC1 + VAC2
            If (mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False) Then
                RCONCEPTOS("51AR").Total = 0
                RCONCEPTOS("51R").Total = 0
                RCONCEPTOS("IMP1R").Total = 0
                RCONCEPTOS("CREDR").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_R_REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "51C" either from a capture or by applying the worker's average ISPT rate on a monthly
    ''' salary to the PGR3 Total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim IMPUESTO As CLS_CONCEPTO = mCONCEPTOS("51C")
            Dim DíasDelMes As Integer
            Dim MENSUALANTES As Double = 0
            Dim MENSUAL As Double
            Dim PorcentajeISPT As Double
            Dim Imp As Double
            ' A captured concept takes its first nonzero Cap. If all three are zero, the Total is
            ' set to 0 rather than left as it was.
            If IMPUESTO.Capturado = True Then
                If IMPUESTO.Cap1 <> 0 Then
                    IMPUESTO.Total = IMPUESTO.Cap1
                ElseIf IMPUESTO.Cap2 <> 0 Then
                    IMPUESTO.Total = IMPUESTO.Cap2
                ElseIf IMPUESTO.Cap3 <> 0 Then
                    IMPUESTO.Total = IMPUESTO.Cap3
                Else
                    IMPUESTO.Total = 0
                End If
            Else
                ' Unlike the 30-day methods above, this one counts the actual days in the month of
                ' the period's start date.
                DíasDelMes = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))

                Dim dblSueldoMensual As Double
                dblSueldoMensual = mTRABAJADOR.SueldoDiario * DíasDelMes
                Dim datos As New CLS_IMPUESTOS
                datos.CalculoReglamento113_(dblSueldoMensual)
                Dim ImpuestoMensualAntes As Double = datos.ISPT
                ' This is the average rate, not a marginal one. Example: SueldoDiario 300 in a
                ' 31-day month gives 9300. If ISPT is 930 the rate is 0.10, and a PGR3 Total of
                ' 2000 yields 200. A SueldoDiario of zero makes this 0 / 0, which is NaN.
                PorcentajeISPT = ImpuestoMensualAntes / dblSueldoMensual
                MENSUAL = mCONCEPTOS("PGR3").Total

                Imp = MENSUAL * PorcentajeISPT
                IMPUESTO.Total = Imp
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Ajuste ISPT"

    ''' <summary>
    ''' Applies only to a captured "51D". With Cap3 equal to 0, Cap1 becomes the Total; otherwise
    ''' the Total is set to 0.01. When it is not captured, the Total is left untouched.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim RCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")
            ' The Cap3 flag is the same one the Reglamento 86 method reads. There, a Cap3 of 1
            ' makes "51D"'s Cap1 the bonus tax.
            If RCONCEPTO.Capturado Then
                If RCONCEPTO.Cap3 = 0 Then
                    RCONCEPTO.Total = RCONCEPTO.Cap1
                Else
                    RCONCEPTO.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R-key twin of d_51D_AjusteAnualIspt, working on "51DR" with the same Cap3 rule.
    ''' </summary>
    Public Function d_51D_R_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim RCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51DR")
            If RCONCEPTO.Capturado Then
                If RCONCEPTO.Cap3 = 0 Then
                    RCONCEPTO.Total = RCONCEPTO.Cap1
                Else
                    RCONCEPTO.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_R_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lets the first nonzero Cap of "51B" replace its Total, with no Capturado check. With all
    ''' Caps zero, the value written by d_51x_REGLAMENTO_86_ stays in place.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RCONCEPTOS As CLS_COLLECTION_CONCEPTOS : RCONCEPTOS = mCONCEPTOS

            If RCONCEPTOS("51B").Cap1 <> 0 Then
                RCONCEPTOS("51B").Total = RCONCEPTOS("51B").Cap1
            ElseIf RCONCEPTOS("51B").Cap2 <> 0 Then
                RCONCEPTOS("51B").Total = RCONCEPTOS("51B").Cap2
            ElseIf RCONCEPTOS("51B").Cap3 <> 0 Then
                RCONCEPTOS("51B").Total = RCONCEPTOS("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills "51C" from a capture or by drawing installments from the worker's outstanding
    ''' balances.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' A captured concept uses only Cap1. Cap2 and Cap3 are ignored, and a zero Cap1 forces
            ' the Total to 0.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf Not mSALDOS Is Nothing Then
                ' Every balance keyed "51C" contributes. The Total accumulates across balances and
                ' on top of whatever Total the concept already had, while Saldo keeps the
                ' remainder of the last matching balance.
                For Each saldo As CLS_SALDOS In mSALDOS
                    If saldo.ClaveConcepto = "51C" Then
                        Dim _var As Double
                        _var = saldo.Saldo - saldo.Descuento
                        With mCONCEPTOS("51C")
                            ' Takes the scheduled installment while the balance exceeds it;
                            ' otherwise it takes the rest of the balance and leaves 0. Saldo 500
                            ' with Descuento 200 adds 200 and leaves 300. Saldo 150 with Descuento
                            ' 200 adds 150 and leaves 0.
                            .Total += IIf(_var > 0, saldo.Descuento, saldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(_var > 0, _var, 0)
                        End With
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R-key twin of d_51C_AJUSTE_CREDITO_, drawing from balances keyed "51CR".
    ''' </summary>
    Public Function d_51C_R_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("51CR").Capturado Then
                If mCONCEPTOS("51CR").Cap1 <> 0 Then
                    mCONCEPTOS("51CR").Total = mCONCEPTOS("51CR").Cap1
                Else
                    mCONCEPTOS("51CR").Total = 0
                End If
            ElseIf Not mSALDOS Is Nothing Then
                For Each saldo As CLS_SALDOS In mSALDOS
                    If saldo.ClaveConcepto = "51CR" Then
                        Dim _var As Double
                        _var = saldo.Saldo - saldo.Descuento
                        With mCONCEPTOS("51CR")
                            ' The same installment rule applies: Descuento while the balance
                            ' exceeds it, otherwise the full remaining Saldo.
                            .Total += IIf(_var > 0, saldo.Descuento, saldo.Saldo)
                            mCONCEPTOS("51CR").Saldo = IIf(_var > 0, _var, 0)
                        End With
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_R_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Complemento Subsidio"
    ''' <summary>
    ''' "51E" has no computed value in this method. The first nonzero Cap replaces its Total, and
    ''' with all Caps zero the Total is left unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim RCONCEPTOS As CLS_COLLECTION_CONCEPTOS : RCONCEPTOS = mCONCEPTOS

            If RCONCEPTOS("51E").Cap1 <> 0 Then
                RCONCEPTOS("51E").Total = RCONCEPTOS("51E").Cap1
            ElseIf RCONCEPTOS("51E").Cap2 <> 0 Then
                RCONCEPTOS("51E").Total = RCONCEPTOS("51E").Cap2
            ElseIf RCONCEPTOS("51E").Cap3 <> 0 Then
                RCONCEPTOS("51E").Total = RCONCEPTOS("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R-key twin of d_51E_ComplementoSubsidioEmpleo, using the same first-nonzero Cap rule on
    ''' "51ER".
    ''' </summary>
    Public Function d_51E_R_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim RCONCEPTOS As CLS_COLLECTION_CONCEPTOS : RCONCEPTOS = mCONCEPTOS

            If RCONCEPTOS("51ER").Cap1 <> 0 Then
                RCONCEPTOS("51ER").Total = RCONCEPTOS("51ER").Cap1
            ElseIf RCONCEPTOS("51ER").Cap2 <> 0 Then
                RCONCEPTOS("51ER").Total = RCONCEPTOS("51ER").Cap2
            ElseIf RCONCEPTOS("51ER").Cap3 <> 0 Then
                RCONCEPTOS("51ER").Total = RCONCEPTOS("51ER").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_R_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function


#End Region

End Class
