' Computes payroll deduction concepts for one worker and one period. Each method writes the Total,
' and for some concepts the Saldo, of entries in the mCONCEPTOS collection, which is keyed by
' concept code. The value comes either from manually captured values (Cap1, Cap2, Cap3, or the
' Capturado flag) or from other concepts' totals, worker data, period flags, the global gPARAMS02
' parameters and the dbPORCIMSS rate table. Several methods read totals that other methods
' produce, such as 52 feeding 55, 45 feeding 53 and DVIG feeding 56, 59 and 60, so the caller must
' keep that order. Every method catches its own exceptions and shows them in a message box. A
' failure therefore leaves the concept with whatever had been assigned before it, and the run
' carries on.
Imports LORVAVEX.ESPIRIT.LOGIC
Imports LORVAVEX.PROCNASA
Imports System.Data.SqlClient


Partial Public Class CLS_WELNOMEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes concept 51C from captured data, or else from the worker's outstanding balances. The
    ''' non-captured branch adds to the existing Total with +=, so Total has to start at 0 for this
    ''' period or the amounts build up.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            ' Captured path: Total ends up equal to Cap1 whether or not Cap1 is zero, because the
            ' zero branch also assigns 0.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection, the non-captured path leaves Total and Saldo of 51C
                ' unchanged.
                If Not mSALDOS Is Nothing Then
                    Dim objSALDOS As CLS_SALDOS
                    Dim mCONCEPTO As CLS_CONCEPTO
                    Dim mSALDO_DESC As Double

                    For Each objSALDOS In mSALDOS
                        If objSALDOS.ClaveConcepto = "51C" Then

                            mSALDO_DESC = objSALDOS.Saldo - objSALDOS.Descuento
                            mCONCEPTO = mCONCEPTOS.Item("51C")
                            ' The period takes the scheduled discount while the balance exceeds
                            ' it, and otherwise takes only what is left. With Saldo 500 and
                            ' Descuento 200 it adds 200 and leaves 300. With Saldo 150 and
                            ' Descuento 200 the difference is -50, so it adds 150 and leaves 0.
                            mCONCEPTO.Total += IIf(mSALDO_DESC > 0, objSALDOS.Descuento, objSALDOS.Saldo)
                            ' Saldo is overwritten on each matching entry. With several "51C"
                            ' balances, Total sums all of them but Saldo keeps only the last
                            ' entry's remainder.
                            mCONCEPTOS("51C").Saldo = IIf(mSALDO_DESC > 0, mSALDO_DESC, 0)

                        End If
                    Next

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 52, the worker's fee. It is either captured, zero for workers at or below
    ''' the minimum wage, or the sum of five rate-based components taken from the newest dbPORCIMSS
    ''' row in effect at the period start.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim MIXTOImss As Double
            Dim CPT_R10, PDT_R10, CRPT_R10, IVT_R10, CVT_R10 As Double
            Dim CVST_R10, IVST_R10 As Integer
            Dim NoDiasQnal, DiasIncap, DiasFaltas, DiasAusencia As Integer
            Dim PrestacionesDinero As Double
            Dim GastosMedicos As Double
            Dim InvalidezVida As Double
            Dim CesantiaVejez As Double
            Dim SDI As Double
            Dim SMG As Double
            Dim SMGdf As Double
            Dim DivisorMes As Integer
            Dim TasaDesempleo As Double
            Dim dv As DataRow()
            Dim dr As DataRow
            Dim ConceptoMA As Double
            Dim oTRAB As CLS_TRABAJADORc
            Dim mCONCEPTO As CLS_CONCEPTO

            With mCONCEPTOS
                With mPERIODO
                    oTRAB = mTRABAJADOR
                    SMGdf = gPARAMS02.SalarioMinimoDf
                    ' Two minimums play different roles: SMG comes from the worker and period and
                    ' is used only for the exemption test, while SMGdf from gPARAMS02 sets the
                    ' 3-times threshold and the caps.
                    SMG = MOD_FUNCIONES.GetSalarioMinimo_(oTRAB, mPERIODO) 'salario minimo general
                    DivisorMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    NoDiasQnal = mCONCEPTOS.Item("DVIG").Total
                    mCONCEPTO = mCONCEPTOS.Item("52")
                    ' Captured values take priority in the order Cap1, Cap2, Cap3. When none of
                    ' them is nonzero, Total is 0.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                            ' Only a Cap1 capture also adds its amount to the DVIG day total.
                            ' Concepts computed afterwards that read DVIG, such as 56, 59 and 60,
                            ' see the increased count.
                            mCONCEPTOS.Item("DVIG").Total += mCONCEPTO.Cap1
                        ElseIf (mCONCEPTO.Cap2 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf (mCONCEPTO.Cap3 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If

                    Else
                        ' The exemption compares the daily salary, not SueldoIntegrado, with SMG.
                        ' A salary exactly at the minimum is exempt.
                        If oTRAB.SueldoDiario <= SMG Then
                            mCONCEPTOS.Item("52").Total = 0
                        Else

                            TasaDesempleo = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365

                            ConceptoMA = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / oTRAB.DiasTrabajados

                            SDI = oTRAB.SueldoIntegrado
                            ' The newest rate row dated up to the period's start is used. If no row
                            ' qualifies, every rate stays 0 and the whole fee comes out 0.
                            dv = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                            If (dv.Length > 0) Then
                                dr = dv(0)
                                ' IIf evaluates both branches, and null columns become 0. CVST_R10
                                ' and IVST_R10 are Integer, so a fractional value in those columns
                                ' is rounded when assigned.
                                CPT_R10 = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                                PDT_R10 = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                                CRPT_R10 = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                                IVT_R10 = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                                CVT_R10 = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                                CVST_R10 = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                                IVST_R10 = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                            End If

                            ' DiasFaltas adds four day concepts (DVIG, DPEND, DVAC and DPXP) and
                            ' is the day base for every component. DAUS days are added only to the
                            ' maternity components below.
                            DiasFaltas = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total
                            DiasAusencia = mCONCEPTOS.Item("DAUS").Total
                            DiasIncap = mCONCEPTOS.Item("DINCAP").Total 'enfermedad maternidad

                            '***********************************************************************************************
                            '***********************************RAMO DE MATERNIDAD *****************************************
                            '***********************************************************************************************
                            'Cuota Mixta del ramo de maternidad

                            MIXTOImss = (SDI - SMGdf * 3) * (CPT_R10 / 100) * (DiasFaltas + DiasAusencia)

                            ' Only the part of SDI above three times SMGdf is charged. With SDI
                            ' 500, SMGdf 100, CPT 1.1 and 15 days, the result is
                            ' (500-300)*0.011*15 = 33. With SDI 250 the raw value is negative and
                            ' is clamped to 0.
                            If MIXTOImss < 0 Then MIXTOImss = 0 'Definimos si el calculo es negativo a 0 siempre sera positivo

                            ' Unlike the mixed fee, these two components apply their rates to the
                            ' full SDI over the same days, including the absence days.
                            PrestacionesDinero = SDI * (PDT_R10 / 100) * (DiasFaltas + DiasAusencia)
                            GastosMedicos = SDI * (CRPT_R10 / 100) * (DiasFaltas + DiasAusencia)

                            '*************************************************************************************
                            '**************************************INVALIDEZ Y VIDA *******************************
                            '**************************************************************************************

                            If oTRAB.SueldoIntegrado >= IVST_R10 * SMGdf Then
                                ' The base is capped at IVST_R10 times SMGdf. With IVST 25 and
                                ' SMGdf 100 the cap is 2500, so an SDI of 3000 is charged on 2500
                                ' while an SDI of 2000 is charged on 2000.
                                InvalidezVida = SMGdf * IVST_R10 * (IVT_R10 / 100) * DiasFaltas
                            Else
                                InvalidezVida = oTRAB.SueldoIntegrado * (IVT_R10 / 100) * DiasFaltas
                            End If

                            If oTRAB.SueldoIntegrado >= CVST_R10 * SMGdf Then
                                ' This uses the same cap rule as above with the CVST_R10 multiple
                                ' and CVT_R10 rate, and it counts only DiasFaltas days.
                                CesantiaVejez = SMGdf * CVST_R10 * (CVT_R10 / 100) * DiasFaltas
                            Else
                                CesantiaVejez = oTRAB.SueldoIntegrado * (CVT_R10 / 100) * DiasFaltas
                            End If

                            If MIXTOImss < 0 Then
                                MIXTOImss = 0
                            End If

                            ' The concept total is the plain sum of the five components. Concept
                            ' 52A is reset to 0 only on this computed path; the captured and
                            ' exempt paths leave it alone.
                            mCONCEPTOS.Item("52").Total = MIXTOImss + PrestacionesDinero + GastosMedicos + InvalidezVida + CesantiaVejez
                            mCONCEPTOS.Item("52A").Total = 0

                        End If
                    End If
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("d_52_IMSS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Links concept 53 with concept 45. A nonzero captured Cap1 sets both totals. A capture with
    ''' Cap1 zero leaves both unchanged. Without a capture, 53 copies 45's current total, so 45 must
    ''' already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS

            Try
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If

                Else
                    .Item("53").Total = .Item("45").Total ' VALES DE DESPENSA Y REEMBOLSO
                End If
            Catch ex As Exception
                MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' Sets concepts 54 and 54A from concept 42's total, or from a nonzero captured Cap1. Only the
    ''' non-captured path updates the Saldo fields.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then

                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1

                    End If


                Else

                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total


                    ' Saldo becomes the yearly accumulated amount plus this period's total, for
                    ' example 1200 accumulated plus 100 gives 1300. The check covers only "54", so
                    ' whenever "54" exists in mANUALES, "54A" must also be there or the lookup
                    ' fails into the Catch.
                    If Not (mANUALES("54") Is Nothing) Then

                        .Item("54").Saldo = mANUALES("54").AcumuladoAnual + .Item("54").Total
                        .Item("54A").Saldo = mANUALES("54A").AcumuladoAnual + .Item("54A").Total

                    Else

                        ' With no annual record for 54, the running balance starts from this
                        ' period's total alone.
                        .Item("54").Saldo = .Item("54").Total
                        .Item("54A").Saldo = .Item("54A").Total

                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills concept 55 from Cap1 when captured, even if Cap1 is zero. Otherwise
    ''' CalculaPensionAlimenticia computes it from the totals of PERC, 51, 51A and 52, so those
    ''' concepts must be computed first.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else

                            ' The innermost With is the worker, so this call and the ClaveCompania
                            ' and Clave arguments below refer to mTRABAJADOR. The worker's kardex
                            ' is loaded just before the calculation uses the worker's keys.
                            .LoadKardexBasico()
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia( _
                                                                        .ClaveCompania, _
                                                                        .Clave, _
                                                                        mPERIODO.TipoNomina, _
                                                                        mPERIODO.Clave, _
                                                                        mCONCEPTOS("PERC").Total, _
                                                                        mCONCEPTOS("51").Total, _
                                                                        mCONCEPTOS("51A").Total, _
                                                                        mCONCEPTOS("52").Total, _
                                                                        0, _
                                                                        0, _
                                                                        0, _
                                                                        0, _
                                                                        0)

                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Computes concept 56, the credit deduction, according to the worker's TipoCredito. It also
    ''' derives a monthly amortization that drives a month-end top-up and a bimester-start insurance
    ''' charge.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim DivisorMes As Double
            Dim Amortizacion As Double
            Dim Acumulado As Double


            With mPERIODO
                ' DivisorMes is the number of days in the month of the period's start, for example
                ' 30 for a period starting in April.
                DivisorMes = Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                With mANUALES
                    Dim NoDiasQnal As Double
                    ' Captured values take priority in the order Cap1, Cap2, Cap3, and none of the
                    ' automatic adjustments below apply to them.
                    If mCONCEPTOS("56").Capturado Then

                        If mCONCEPTOS("56").Cap1 <> 0 Then
                            mCONCEPTOS("56").Total = mCONCEPTOS("56").Cap1
                        ElseIf (mCONCEPTOS("56").Cap2 <> 0) Then
                            mCONCEPTOS("56").Total = mCONCEPTOS("56").Cap2
                        ElseIf (mCONCEPTOS("56").Cap3 <> 0) Then
                            mCONCEPTOS("56").Total = mCONCEPTOS("56").Cap3
                        Else
                            mCONCEPTOS("56").Total = 0
                        End If

                    Else
                        'Calculo para credito infonavit*******************************************

                        NoDiasQnal = mCONCEPTOS("DVIG").Total
                        ' Types 1 and 4 use a percentage of SueldoIntegrado over the DVIG plus
                        ' DVAC days. With ValorCredito 20, SDI 400, 15 days and a 30-day month,
                        ' Total is 1200 and Amortizacion is 2400.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            mCONCEPTOS("56").Total = mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total)) / 100
                            Amortizacion = mTRABAJADOR.SueldoIntegrado * DivisorMes * (mTRABAJADOR.ValorCredito / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates a fixed monthly amount by days. 3000 with a 30-day
                            ' month and 15 days gives 1500. With 0 days the Double division gives
                            ' infinity, so Total becomes 0.
                            mCONCEPTOS("56").Total = mTRABAJADOR.ValorCredito / (DivisorMes / NoDiasQnal)
                            Amortizacion = mTRABAJADOR.ValorCredito
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim myLdf As Double
                            myLdf = gPARAMS02.SalarioMinimoDf
                            ' Type 3 treats ValorCredito as a count of SMGdf per month, prorated
                            ' by days. SMGdf 100, ValorCredito 30, a 30-day month and 15 days give
                            ' 1500, with Amortizacion 3000.
                            mCONCEPTOS("56").Total = (myLdf * mTRABAJADOR.ValorCredito / DivisorMes) * (NoDiasQnal)
                            Amortizacion = myLdf * mTRABAJADOR.ValorCredito
                        End If

                        ' Any other TipoCredito leaves Total as it was and Amortizacion at 0. The
                        ' top-up runs only when this period produced a positive amount.
                        If mCONCEPTOS("56").Total > 0 Then
                            'acumulado
                            Acumulado = Amortizacion - (.Item("56").AcumuladoMensual + mCONCEPTOS("56").Total)
                            ' Top-up rule: in the month-end period, when this month's accumulated
                            ' deduction plus this period's amount still falls short of the monthly
                            ' amortization, the shortfall is added now and kept in Cap3. With
                            ' Amortizacion 2400, AcumuladoMensual 1000 and Total 1200, 200 is
                            ' added, for a Total of 1400.
                            If Acumulado > 0 And mPERIODO.IsMesFin Then

                                ' The shortfall is stored in Cap3 as well as added to Total.
                                mCONCEPTOS("56").Cap3 = Acumulado
                                mCONCEPTOS("56").Total += Acumulado

                            End If

                        End If

                        ' The insurance charge is added after the top-up has been computed, so it
                        ' never counts toward covering the monthly amortization, and it applies
                        ' only when there is a deduction this period.
                        If mPERIODO.IsBimestreInicio Then
                            If mCONCEPTOS("56").Total > 0 Then
                                mCONCEPTOS("56").Total += gPARAMS02.PolizaSeguroInfonavit
                            End If
                        End If

                    End If


                End With

            End With


        Catch ex As Exception

            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets 56A from the first nonzero captured value in the order Cap1, Cap2, Cap3. Capturado is
    ''' ignored, and when all three are zero the Total keeps its previous value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If (.Item("56A").Cap1 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf (.Item("56A").Cap2 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf (.Item("56A").Cap3 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The Capturado flag forces Cap1 even when it is zero, which hides any Cap2 or
                ' Cap3 value. Otherwise the first nonzero of Cap2 and Cap3 wins, and when neither
                ' is nonzero the Total is left unchanged.
                If (.Item("57").Cap1 <> 0) Or .Item("57").Capturado Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf (.Item("57").Cap2 <> 0) Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf (.Item("57").Cap3 <> 0) Then
                    .Item("57").Total = .Item("57").Cap3
                End If

            End With

        Catch ex As Exception

            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Charges the fixed gPARAMS02 union fee once per month, in the month-end period, to "SA"
    ''' workers whose concept 01 total is positive. Outside those conditions, and when not captured,
    ''' Total is untouched.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mPERIODO

                    If mCONCEPTOS.Item("58").Capturado Then
                        If mCONCEPTOS.Item("58").Cap1 <> 0 Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        Else
                            mCONCEPTOS.Item("58").Total = 0
                        End If
                    Else
                        If .IsMesFin Then
                            If mTRABAJADOR.TipoTrabajador.Trim = "SA" And mCONCEPTOS.Item("01").Total > 0 Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                        End If 'fin de la si el periodo es fin 

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS


                If .Item("58A").Capturado Then

                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If

                Else

                    ' The registration fee applies to an "SA" worker only while the annual
                    ' accumulated PERC is still 0, that is, before any earlier period of the year
                    ' has recorded earnings. The annual "PERC" entry must exist.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" _
                                 And mANUALES("PERC").AcumuladoAnual = 0 Then

                        .Item("58A").Total = gPARAMS02.InscripcionSindical

                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The threshold is 2.4 times SMGdf, for example 240 when SMGdf is 100.
            Dim MONTOmaximo As Double
            Dim SMGparaDF As Double
            Dim asist As Integer
            With mCONCEPTOS
                With mTRABAJADOR

                    With mPERIODO
                        SMGparaDF = gPARAMS02.SalarioMinimoDf
                        MONTOmaximo = SMGparaDF * 2 * 1.2
                        If mCONCEPTOS.Item("59").Capturado Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            ' AndAlso skips the DescuentoComedor flag when the salary does not
                            ' exceed the threshold. With SMGdf 100 and DVIG plus DPEND of 15 days,
                            ' the charge is 20*15 = 300. asist is Integer, so fractional day
                            ' totals are rounded.
                            If mTRABAJADOR.SueldoDiario > MONTOmaximo AndAlso gPARAMS02.DescuentoComedor Then
                                asist = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total 'Asistencia Normal
                                mCONCEPTOS.Item("59").Total = (SMGparaDF * 0.2) * asist
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    Else
                        .Item("60").Total = 0
                    End If

                Else

                    ' Applies the fixed 30 charge only to "SA" workers with at least one paid,
                    ' vacation or pending day. Otherwise the uncaptured Total stays as it was.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                        If .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total > 0 Then
                            .Item("60").Total = 30
                        End If

                    End If 'Solo si es sindicalizado

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Uses the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When
                ' all three are zero the Total is left unchanged.
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf (.Item("60A").Cap2 <> 0) Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf (.Item("60A").Cap3 <> 0) Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)

        End Try
    End Function

    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' This follows the same first-nonzero rule as 60A, and the Total is likewise
                ' unchanged when all three captures are zero.
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf (.Item("60B").Cap2 <> 0) Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf (.Item("60B").Cap3 <> 0) Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objTRABAJADORc As CLS_TRABAJADORc
            With mCONCEPTOS

                objTRABAJADORc = mTRABAJADOR

                ' Cap1 is a day count priced at the daily salary and Cap2 a flat amount added on
                ' top. With SueldoDiario 400, Cap1 3 and Cap2 100, Total is 1300. This runs
                ' regardless of Capturado, so empty captures give 0.
                .Item("61").Total = (objTRABAJADORc.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                'Formula: Sueldo Diario * Cantidad Dias

            End With

        Catch ex As Exception

            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)

        End Try
    End Function

    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim objSaldos As CLS_SALDOS

            With mCONCEPTOS
                ' Only Cap1 counts here. The balance collection is not read, and a zero Cap1
                ' resets the Total to 0.
                If .Item("62").Cap1 <> 0 Then
                    .Item("62").Total = .Item("62").Cap1
                Else
                    .Item("62").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            With mCONCEPTOS
                ' 64A is set only when captured. Otherwise its Total is left unchanged.
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges 20% of SalarioMinimoDf per calendar day of the period when the worker has a
    ''' non-blank Referencia. With SalarioMinimoDf 100 and a 15-day period, that is 20*15 = 300;
    ''' with a blank Referencia the uncaptured Total is left unchanged.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("65").Capturado Then
                            If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                            Else
                                mCONCEPTOS.Item("65").Total = 0
                            End If
                        Else
                            Dim SMG As Double = gPARAMS02.SalarioMinimoDf 'salario minimo general
                            If mTRABAJADOR.Referencia.Trim <> "" Then

                                mCONCEPTOS.Item("65").Total = (SMG * 0.2) * mPERIODO.Dias

                            End If

                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

End Class
