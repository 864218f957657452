' Computes payroll tax, social-security and deduction lines for one worker and one period by
' reading and rewriting the Total of entries in a concept collection keyed by string codes such as
' "51", "52" or "PGR1". The methods share no fields: all state passes through mCONCEPTOS, so later
' methods see what earlier ones wrote. d_55 reads "51" and "52", and d_51x zeroes lines that
' d_51_ISPT_SA_ writes, so call order changes results. Captured values Cap1, Cap2 and Cap3 replace
' computed totals, with the first nonzero one winning. Every method catches its own exceptions and
' shows them in a MessageBox, leaving totals already written in place.
#Region " Imports "

Imports System.Windows.Forms
Imports Consoft
Imports Procnasa
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Imports LORVAVEX.ESPIRIT.Tiempos

#End Region

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO

#Region " Impuestos "


    ''' <summary>
    ''' Returns nothing; its results are the Totals it writes into the collection. PGR1 is turned
    ''' into a monthly base and looked up in three bracket tables. That gives IMP1 (tax), SUBS and
    ''' SUBN (subsidy) and CRED (credit). The net amount is split into 51 when positive or 51A
    ''' otherwise, and captured values can override each of these.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim BaseCalculoSA As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

#Region " Calculo de Sobre Ajuste "
        Dim TablaSobreAjuste As CLS_TABLAS_IMPUESTOS

        Dim CuotaFija_SA As Double
        Dim Porcentaje_SA As Double
        Dim Isr_SA As Double
#End Region

        Dim Base_Calculo As Double
        Dim Dias_Calculo As Double
        Dim Periodo As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            Dias_Calculo = gPARAMS02.DiasProyecta
            ' Every daily-to-monthly and monthly-to-period conversion below uses this fixed
            ' 30.4166, not the parameter read on the previous line.
            Dias_Calculo = 30.4166

            Base_Calculo = Conceptos("DNOM").Total + Conceptos("DPEND").Total

            ' Scales the PGR1 amount to a monthly base by dividing it by the period's days and
            ' multiplying by 30.4166. For example, 1500 over 15 days is 100 a day, which gives a
            ' base of 3041.66. A zero day count does not throw, because Double division yields
            ' Infinity or NaN.
            BaseCalculoSA = (Conceptos("PGR1").Total / Base_Calculo) * Dias_Calculo

            ' A nonzero capture replaces the PGR1 Total and the base is recomputed from it. Unlike
            ' IMP1 and 51, this does not require Capturado to be set.
            If Conceptos("PGR1").Cap1 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                BaseCalculoSA = (Conceptos("PGR1").Total / Base_Calculo) * Dias_Calculo
            ElseIf Conceptos("PGR1").Cap2 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap2
                BaseCalculoSA = (Conceptos("PGR1").Total / Base_Calculo) * Dias_Calculo
            ElseIf Conceptos("PGR1").Cap3 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap3
                BaseCalculoSA = (Conceptos("PGR1").Total / Base_Calculo) * Dias_Calculo
            End If


#Region " Calculo de Sobre Ajuste "

            ' Three bracket rows are fetched for the same monthly base. They feed the tax (IMP1),
            ' subsidy (SUBS and SUBN) and credit (CRED) lines below.
            TablaSobreAjuste = CLS_TABLAS_IMPUESTOS. _
                GetTablaImpuestos113(BaseCalculoSA)

            Dim TablaSobreAjusteSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseCalculoSA)
            Dim TablaSobreAjusteCre As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseCalculoSA)

            Dim LimiteInferior_SA As Double

            LimiteInferior_SA = TablaSobreAjuste.LimiteInferior

            CuotaFija_SA = TablaSobreAjuste.CuotaFija
            Porcentaje_SA = (TablaSobreAjuste.Excedente / 100)

            ' Monthly tax is the excess over the bracket's lower limit times its rate, plus its
            ' fixed fee. For example, base 3041.66, limit 2000, rate 10 and fee 50 give 1041.66 ×
            ' 0.10 + 50 = 154.17.
            Isr_SA = ((BaseCalculoSA - LimiteInferior_SA) * Porcentaje_SA) + CuotaFija_SA


            ' Converts monthly tax back to the period. Continuing the example, 154.17 / 30.4166 ×
            ' 15 days is about 76.03.
            Conceptos("IMP1").Total = (Isr_SA / Dias_Calculo) * Base_Calculo

            ' IMP1 is overridden only when Capturado is True; otherwise the computed value stays.
            If Conceptos("IMP1").Capturado = True Then
                If Conceptos("IMP1").Cap1 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
                ElseIf Conceptos("IMP1").Cap2 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap2
                ElseIf Conceptos("IMP1").Cap3 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap3
                End If
            End If

            Dim IsrTasaSubsidio As Double
            Dim LimiteInferiorSubsidio As Double
            Dim CuotaFijaSub As Double
            Dim Porcentaje_ExcedenteSub As Double
            Dim CuotaFijaCre As Double

            LimiteInferiorSubsidio = TablaSobreAjusteSub.LimiteInferior
            CuotaFijaSub = TablaSobreAjusteSub.CuotaFija
            Porcentaje_ExcedenteSub = (TablaSobreAjusteSub.Excedente / 100)

            ' The subsidy multiplies the tax-table rate by the subsidy-table rate on the same
            ' excess and adds the subsidy fee. It then scales the result by the global
            ' FactorSubcidio.
            IsrTasaSubsidio = (((BaseCalculoSA - LimiteInferiorSubsidio) * Porcentaje_SA * Porcentaje_ExcedenteSub) + CuotaFijaSub) * gPARAMS02.FactorSubcidio

            Conceptos("SUBS").Total = (IsrTasaSubsidio / Dias_Calculo) * Base_Calculo

            ' SUBN is the part of the unfactored subsidy that the factor removed. With an
            ' unfactored 40 and a factor of 0.6, SUBS uses 24 and SUBN uses 16, both then prorated
            ' to the period's days.
            Conceptos("SUBN").Total = ((((BaseCalculoSA - LimiteInferiorSubsidio) * Porcentaje_SA * Porcentaje_ExcedenteSub) + CuotaFijaSub) - IsrTasaSubsidio) / Dias_Calculo * Base_Calculo

            CuotaFijaCre = TablaSobreAjusteCre.CuotaFija
            ' The credit uses only the fixed fee of its bracket row, prorated from 30.4166 days to
            ' the period's days.
            Conceptos("CRED").Total = CuotaFijaCre / Dias_Calculo * Base_Calculo

            If Conceptos("CRED").Cap1 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap1
            ElseIf Conceptos("CRED").Cap2 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap2
            ElseIf Conceptos("CRED").Cap3 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap3
            End If

            Dim IMPUESTO As Double

            ' The net is tax minus subsidy plus credit. IMP1 76, SUBS 20 and CRED 90 give −34, so
            ' 51 becomes 0 and 51A becomes −34. An exact zero takes the Else branch, and both end
            ' up 0.
            IMPUESTO = Conceptos("IMP1").Total - (Conceptos("SUBS").Total + Conceptos("CRED").Total)

            If IMPUESTO > 0 Then
                Conceptos("51").Total = IMPUESTO
                Conceptos("51A").Total = 0
            Else
                Conceptos("51").Total = 0
                Conceptos("51A").Total = IMPUESTO
            End If

            If Conceptos("51").Capturado = True Then
                If Conceptos("51").Cap1 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap1
                ElseIf Conceptos("51").Cap2 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap2
                ElseIf Conceptos("51").Cap3 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap3
                End If
            End If

            ' Unlike 51, the 51A override does not depend on Capturado; any nonzero capture wins.
            If Conceptos("51A").Cap1 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap1
            ElseIf Conceptos("51A").Cap2 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap2
            ElseIf Conceptos("51A").Cap3 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap3
            End If
#End Region

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


#End Region

#Region " Ajustes isptt  "

#Region " Impuestos "

#Region " Ajuste de Impuestos "
    ''' <summary>
    ''' Builds the 51B adjustment from the taxable parts of concepts 30 and 21 when their Reglamento
    ''' is 86. It also zeroes 51, 51A, IMP1 and CRED in special periods. d_51_ISPT_SA_ rewrites
    ''' those four lines, so the zeroing lasts only if that method does not run afterwards.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim HT As New CLS_IMPUESTOS
        Dim HX As New CLS_IMPUESTOS
        Dim HXG As New CLS_IMPUESTOS

        Dim HN As Double
        Dim HN_DIFERENCIA As Double
        Dim HN_AJUSTE As Double

        Dim HX_MONTO As Double
        Dim HX_AJUSTE As Double

        Dim HT_SD As Double
        Dim HX_SD As Double
        Dim HXG_SD As Double

        Dim DIAS_BANCO As Integer = 30
        Dim HN_DIAS As Double
        Dim HN_DIFERENCIA_DIAS As Double
        Dim HX_DIAS As Double

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        '- AJUSTE AL ANUAL


        Try
            CONCEPTOS = mCONCEPTOS


            ' The reference monthly income is the daily salary times 30. Its tax, HT.ISPT, is the
            ' baseline that both adjustments below subtract.
            HT_SD = (mTRABAJADOR.SueldoDiario * DIAS_BANCO)
            HT.CalculoReglamento113_(HT_SD)


            If CONCEPTOS("30").Reglamento = 86 Then

                ' A captured 51B supplies the adjustment directly from Cap1. Otherwise a captured
                ' 51D supplies its Cap1 only when its Cap3 is 1. A captured 51D with any other
                ' Cap3 leaves the adjustment at 0.
                If CONCEPTOS("51B").Capturado = True Then
                    HN_AJUSTE = CONCEPTOS("51B").Cap1
                ElseIf CONCEPTOS("51D").Capturado = True Then
                    If CONCEPTOS("51D").Cap3 = 1 Then
                        HN_AJUSTE = CONCEPTOS("51D").Cap1
                    End If
                Else


                    ' The taxable part of 30 is spread as a monthly share, HN / 365 × 30. The
                    ' extra tax from adding that share gives a marginal rate, which is applied to
                    ' the whole taxable amount. For example, salary 300 gives a base of 9000, and
                    ' HN 3650 gives a share of 300. If the tax rises from 950 to 1000, the rate is
                    ' 50 / 300, about 0.1667, and the adjustment is 3650 × 0.1667 ≈ 608.33.
                    HN = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total

                    HN_DIAS = ((HN / 365) * DIAS_BANCO)

                    HX_SD = (HT_SD + HN_DIAS)
                    HX.CalculoReglamento113_((HX_SD))

                    HN_DIFERENCIA = (HX.ISPT - HT.ISPT)

                    ' A zero share means nothing taxable, and the adjustment is set to 0 to avoid
                    ' dividing by it.
                    If HN_DIAS <> 0 Then
                        HN_DIFERENCIA_DIAS = (HN_DIFERENCIA / HN_DIAS)

                        HN_AJUSTE = (HN * HN_DIFERENCIA_DIAS)
                    Else
                        HN_AJUSTE = 0
                    End If
                End If


            Else
                HN_AJUSTE = 0
            End If


            ' Concept 21 follows the same marginal-rate steps with its exempt part EX21 removed.
            ' Unlike concept 30, no captured value is consulted here.
            If CONCEPTOS("21").Reglamento = 86 Then

                HX_MONTO = (CONCEPTOS("21").Total - CONCEPTOS("EX21").Total)

                HX_DIAS = ((HX_MONTO / 365) * DIAS_BANCO)

                HXG_SD = (HT_SD + HX_DIAS)

                HXG.CalculoReglamento113_(HXG_SD)

                HN_DIFERENCIA = (HXG.ISPT - HT.ISPT)

                If HX_DIAS <> 0 Then
                    HN_DIFERENCIA_DIAS = (HN_DIFERENCIA / HX_DIAS)

                    HX_AJUSTE = (HX_MONTO * HN_DIFERENCIA_DIAS)
                Else
                    HX_AJUSTE = 0
                End If
            Else
                HX_AJUSTE = 0
            End If


            ' 51B receives the sum of both adjustments, including captured amounts taken from 51B
            ' or 51D above.
            CONCEPTOS("51B").Total = HN_AJUSTE + HX_AJUSTE

            ' Only periods flagged IsEspecial but not IsEspecial2 have their regular tax lines
            ' cleared.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("51").Total = 0
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes 51C. A captured 51C takes the first nonzero capture, or 0 if none is set. Otherwise
    ''' PGR3 is taxed at the worker's effective monthly rate. d_51C_AJUSTE_CREDITO_ also writes 51C,
    ''' and its uncaptured branch adds to the existing Total, so the result depends on which runs
    ''' and in what order.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim DIAS_MES As Integer
        Dim BaseSD As Double
        Dim TasaISPT As Double = 0
        Dim PGR3 As Double

        Dim _ISPT_ As Double

        Dim Impuestos As New CLS_IMPUESTOS

        Try
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("51C")

            If Concepto.Capturado Then


                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If


            Else
                ' The month length comes from the period's start date. The effective rate is tax
                ' over salary × days. For example, 300 × 31 = 9300, and a tax of 930 gives 10%, so
                ' a PGR3 of 2000 yields 200.
                DIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                BaseSD = (mTRABAJADOR.SueldoDiario * DIAS_MES)
                Impuestos.CalculoReglamento113_(BaseSD)

                TasaISPT = (Impuestos.ISPT / BaseSD)

                PGR3 = mCONCEPTOS("PGR3").Total

                _ISPT_ = PGR3 * TasaISPT


                Concepto.Total = _ISPT_

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 51D is touched. A Cap3 of 0 takes Cap1 as the total; any other Cap3 gives
    ''' 0.01. When Cap3 is 1, d_51x_REGLAMENTO_86_ moves Cap1 into 51B instead.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("51D")

            If Concepto.Capturado Then

                If Concepto.Cap3 = 0 Then
                    Concepto.Total = Concepto.Cap1
                Else
                    Concepto.Total = 0.01
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Overrides 51B with the first nonzero capture without checking Capturado. With no capture,
    ''' the value computed earlier, for example by d_51x_REGLAMENTO_86_, is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Conceptos = mCONCEPTOS

            If Conceptos("51B").Cap1 <> 0 Then
                Conceptos("51B").Total = Conceptos("51B").Cap1
            ElseIf Conceptos("51B").Cap2 <> 0 Then
                Conceptos("51B").Total = Conceptos("51B").Cap2
            ElseIf Conceptos("51B").Cap3 <> 0 Then
                Conceptos("51B").Total = Conceptos("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C uses only Cap1, and Cap2 and Cap3 are ignored. Without a capture, the 51C
    ''' balances in mSALDOS are charged and added onto whatever 51C already holds.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("51C").Capturado Then

                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If


            Else

                If Not mSALDOS Is Nothing Then

                    Dim Saldo As CLS_SALDOS
                    Dim S_Final As Double

                    ' Every balance row for 51C adds to the Total. The stored Saldo, however,
                    ' holds the remainder of the last matching row only.
                    For Each Saldo In mSALDOS
                        If Saldo.ClaveConcepto = "51C" Then
                            ' The remainder decides the charge. Balance 500 with instalment 200
                            ' charges 200 and leaves 300. Balance 150 with instalment 200 gives
                            ' −50, so it charges the 150 left and leaves 0. A remainder of exactly
                            ' 0 also charges the whole balance.
                            S_Final = Saldo.Saldo - Saldo.Descuento

                            With mCONCEPTOS("51C")
                                .Total += IIf(S_Final > 0, Saldo.Descuento, Saldo.Saldo)
                                mCONCEPTOS("51C").Saldo = IIf(S_Final > 0, S_Final, 0)
                            End With

                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Overrides 51E with the first nonzero capture, regardless of Capturado; otherwise its Total
    ''' is left as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            Conceptos = mCONCEPTOS

            If Conceptos("51E").Cap1 <> 0 Then
                Conceptos("51E").Total = Conceptos("51E").Cap1
            ElseIf Conceptos("51E").Cap2 <> 0 Then
                Conceptos("51E").Total = Conceptos("51E").Cap2
            ElseIf Conceptos("51E").Cap3 <> 0 Then
                Conceptos("51E").Total = Conceptos("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function


#End Region

#End Region

#Region " Imss "
    ''' <summary>
    ''' Computes the social-security deduction 52 from the integrated daily salary, rate percentages
    ''' read from dbPORCIMSS, and day counts net of incapacity-type days. A captured 52
    ''' short-circuits the calculation, and workers below a salary threshold get 0.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
#Region " ======================================"
        Dim DAUS As Integer
        Dim DAUS_ACTUAL As Integer
        Dim DAUS_RESTA As Integer


        Dim dtPorcjsIMSS As DataRow

        Dim D11 As Integer
        Dim D11NOM As Integer

        Dim D51BASE As Double

        Dim DAUS_PENSION As Integer
        Dim DAUST As Integer
        Dim DPagoSubsidio As Integer
        Dim Diasmas As Integer

        Dim ExcedenteSMPatronal As Integer
        Dim DiasNormalesPatronal As Integer
        Dim SalarioMinimoPatronal As Integer
        Dim ExcedenteSMObrero As Integer
        Dim SalarioMinimoObrero As Integer

#End Region

        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Anuales As CLS_COLLECTION_CONCEPTOS

        Dim Periodo As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc

        Dim DiasMes As Integer

        Dim Pue_52_SDavg As Double

        Dim Pue_52_CPT As Double
        Dim Pue_52_PDT As Double
        Dim Pue_52_CRPT As Double
        Dim Pue_52_IVT As Double
        Dim Pue_52_CVT As Double
        Dim Pue_52_CVST As Integer
        Dim Pue_52_IVST As Integer

        Dim Cuota_CPT As Double
        Dim Cuota_PDT As Double
        Dim Cuota_CRPT As Double
        Dim Cuota_IVT As Double
        Dim Cuota_CVST As Double

        Dim SMDF As Double
        Dim SMG As Double

        Dim SDI As Double

        Try

            Periodo = mPERIODO
            Trabajador = mTRABAJADOR


            Conceptos = mCONCEPTOS
            Anuales = mANUALES


#Region "-- Tablas - Variables"

            SMDF = gPARAMS02.SalarioMinimoDf
            SMG = GetSalarioMinimo_(Trabajador, Periodo)


            ' Month length comes from the start date of the period, not its end.
            DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
#End Region

            DAUS_PENSION = Anuales("DAUS").AcumuladoMensual
            DAUS_PENSION -= (Anuales("DINCAP").AcumuladoMensual + Anuales("DIASM").AcumuladoMensual + Anuales("DIAST").AcumuladoMensual)

            If (DAUS_ACTUAL >= 7) Then
                DAUS_PENSION = DAUS_PENSION - (7)
            Else
                DAUS_PENSION = 0
            End If


            ' Assigning a Double Total to an Integer rounds to the nearest whole day, with ties
            ' going to even. Absence days minus the three incapacity-type counts can be negative;
            ' the combined figure is clamped to 0 two lines below.
            DAUS = Conceptos("DAUS").Total

            DAUS -= (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)

            DAUST = DAUS_PENSION + DAUS

            DAUST = IIf(DAUST < 0, 0, DAUST)

            ' Paid days in the period: the sum of six day-type totals.
            DPagoSubsidio = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("DPEND").Total + Conceptos("DIASC").Total + Conceptos("SEPD").Total + Conceptos("DPXP").Total

            Diasmas = 0

            ' One extra day is counted only when all five conditions hold: a 31-day month,
            ' TipoNomina 2, the last period of the month, a worker type starting with "C", and
            ' PagoConfianza enabled.
            If DiasMes = 31 And mPERIODO.TipoNomina = 2 And mPERIODO.IsMesFin = True And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                Diasmas = 1
            End If

            Dim c52 As CLS_CONCEPTO = mCONCEPTOS("52")

            ' All three employer day counts have the same value: paid days minus DINCAP, DIASM and
            ' DIAST. The two employee counts also subtract DAUST. For example, 15 paid days with 2
            ' incapacity days and 1 absence give 13 employer days and 12 employee days.
            ExcedenteSMPatronal = DPagoSubsidio - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            DiasNormalesPatronal = DPagoSubsidio - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            SalarioMinimoPatronal = DPagoSubsidio - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)

            ExcedenteSMObrero = DPagoSubsidio - DAUST - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            SalarioMinimoObrero = DPagoSubsidio - DAUST - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)

            ' A captured 52 takes the first nonzero capture, or 0 if none is set. No rate lookup
            ' happens on this path.
            If c52.Capturado Then
                If c52.Cap1 <> 0 Then
                    c52.Total = c52.Cap1

                ElseIf c52.Cap2 <> 0 Then
                    c52.Total = c52.Cap2
                ElseIf c52.Cap3 <> 0 Then
                    c52.Total = c52.Cap3
                Else
                    c52.Total = 0
                End If

            Else

                ' Workers whose integrated salary is under SMDF × 1.0452 get 52 set to 0 and skip
                ' every cuota.
                If Trabajador.SueldoIntegrado < (SMDF * 1.0452) Then
                    Conceptos("52").Total = 0
                Else

                    D51BASE = ((Conceptos("DVAC").Total * Conceptos("21").Total) + Conceptos("30").Total) / 365

                    Pue_52_SDavg = (Conceptos("10").Total + Conceptos("19").Total + Conceptos("18").Total + Conceptos("17").Total + Conceptos("45").Total) / DPagoSubsidio

                    SDI = Trabajador.SueldoIntegrado

#Region "-- Seleccionar Imss Versionnnn"

                    ' The rate row is the newest one dated on or before the period start.
                    ' If no row matches, every rate stays 0 and 52 comes out 0.
                    Dim drPorcjsIMSS() As DataRow = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    If drPorcjsIMSS.Length > 0 Then
                        dtPorcjsIMSS = drPorcjsIMSS(0)


                        ' IIf maps DBNull columns to 0. CVST and IVST are Integers, so their
                        ' values are rounded to whole multiples of the minimum wage.
                        Pue_52_CPT = IIf(IsDBNull(dtPorcjsIMSS("cpt")) = False, dtPorcjsIMSS("cpt"), 0)
                        Pue_52_PDT = IIf(IsDBNull(dtPorcjsIMSS("pdt")) = False, dtPorcjsIMSS("pdt"), 0)
                        Pue_52_CRPT = IIf(IsDBNull(dtPorcjsIMSS("crpt")) = False, dtPorcjsIMSS("crpt"), 0)
                        Pue_52_IVT = IIf(IsDBNull(dtPorcjsIMSS("ivt")) = False, dtPorcjsIMSS("ivt"), 0)
                        Pue_52_CVT = IIf(IsDBNull(dtPorcjsIMSS("cvt")) = False, dtPorcjsIMSS("cvt"), 0)
                        Pue_52_CVST = IIf(IsDBNull(dtPorcjsIMSS("cvst")) = False, dtPorcjsIMSS("cvst"), 0)
                        Pue_52_IVST = IIf(IsDBNull(dtPorcjsIMSS("ivst")) = False, dtPorcjsIMSS("ivst"), 0)


                    End If


#End Region

                    D11 = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("DPEND").Total + Conceptos("DIASC").Total + Conceptos("SEPD").Total + Diasmas + Conceptos("DPXP").Total

                    D11NOM = (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)

                    If Periodo.Categoria = "QUINCENAL" And D11NOM >= 15 Then
                        D11 = D11 - Diasmas
                    End If

                    DAUS_RESTA = Conceptos("DAUS").Total - D11NOM

                    D11 = IIf(D11 <= 0, 0, D11)
                    D11NOM = IIf(D11NOM <= 0, 0, D11NOM)
                    DAUS_RESTA = IIf(DAUS_RESTA <= 0, 0, DAUS_RESTA)

                    If D11 < D11NOM + DAUS_RESTA Then
                        D11NOM = 0
                    End If


                    '-- Cotizacion Incapacidad 
                    Cuota_CPT = ((SDI - (SMDF * 3)) * (Pue_52_CPT / 100)) * ExcedenteSMPatronal
                    ' Only salary above three times SMDF is charged; below that the product is
                    ' negative and clamped to 0. For example, SMDF 100, SDI 450 and rate 1.1 give
                    ' (450 − 300) × 0.011 = 1.65 a day, or 21.45 over 13 days.
                    If Cuota_CPT < 0 Then Cuota_CPT = 0

                    ' Prima de Riesgo 
                    Cuota_PDT = ((SDI * (Pue_52_PDT / 100)) * DiasNormalesPatronal)

                    '-- Invalidez y Vida del IMSS
                    Cuota_CRPT = (SDI * (Pue_52_CRPT / 100)) * SalarioMinimoPatronal

                    '-- Cesanía Vejez Patronal
                    If Trabajador.SueldoIntegrado >= (Pue_52_IVST * SMDF) Then
                        ' The base is capped at IVST × SMDF. With IVST 25 and SMDF 100 the cap is
                        ' 2500, so an SDI of 3000 is charged as 2500. This cuota uses the employee
                        ' day count.
                        Cuota_IVT = ((SMDF * Pue_52_IVST) * (Pue_52_IVT / 100)) * ExcedenteSMObrero
                    Else
                        Cuota_IVT = ((Trabajador.SueldoIntegrado * (Pue_52_IVT / 100)) * ExcedenteSMObrero)
                    End If


                    '-- Cesantia y Vejez Obrero 
                    If Trabajador.SueldoIntegrado >= (Pue_52_CVST * SMDF) Then
                        ' The same cap logic applies with CVST and the CVT rate, over the employee
                        ' day count.
                        Cuota_CVST = ((SMDF * Pue_52_CVST) * (Pue_52_CVT / 100)) * SalarioMinimoObrero
                    Else
                        Cuota_CVST = ((Trabajador.SueldoIntegrado * (Pue_52_CVT / 100)) * SalarioMinimoObrero)
                    End If

                    If Cuota_CPT < 0 Then Cuota_CPT = 0

                    ' 52 is the sum of the five cuotas. 52A is reset only on this calculated path.
                    Conceptos("52").Total = Cuota_CPT + Cuota_PDT + Cuota_CRPT + Cuota_IVT + Cuota_CVST
                    Conceptos("52A").Total = 0

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region " Vales de despensa "

    ''' <summary>
    ''' A captured 53 writes Cap1 into both 53 and 45, so later readers of 45 see the captured
    ''' amount. Without a capture, 53 simply mirrors 45.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS

        Try
            Conceptos = mCONCEPTOS

            If Conceptos("53").Capturado Then

#Region " Capturado = True "

                Conceptos("53").Total = Conceptos("53").Cap1

                ' Solo será apartado
                Conceptos("45").Total = Conceptos("53").Cap1

#End Region

            Else

#Region " Capturado = False "

                Conceptos("53").Total = Conceptos("45").Total

#End Region

            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Fondo de ahorro "
    ''' <summary>
    ''' Without a capture, 54 and 54A both mirror 42. A captured 54 whose Cap1 is 0 leaves both
    ''' lines untouched.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Conceptos = mCONCEPTOS

            If Conceptos("54").Capturado Then
                If Conceptos("54").Cap1 <> 0 Then
                    Conceptos("54").Total = Conceptos("54").Cap1
                    Conceptos("54A").Total = Conceptos("54").Cap1
                End If

            Else
                Conceptos("54").Total = Conceptos("42").Total
                Conceptos("54A").Total = Conceptos("42").Total

            End If


        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Pension alimenticia "

    ''' <summary>
    ''' Writes 55 from the worker's pension settings. The net-of-tax variant reads 51 and 52, so
    ''' those methods must have run first.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim DescuentoPension As Double
        Dim Periodo As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc

        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO


            If Conceptos("55").Capturado Then

                Conceptos("55").Total = Conceptos("55").Cap1

            Else
                ' If the pension starts after the period ends, or its type is neither 1 nor 2, the
                ' discount stays 0 and 55 is still written as 0.
                If Trabajador.FechaInicioPension <= Periodo.FechaFinal Then

                    If Trabajador.TipoPension = 1 Then

                        If Trabajador.TratamientoPension = 0 Then

                            DescuentoPension = (Conceptos("PERC").Total * Trabajador.ValorPension) / 100

                        Else

                            ' A percentage is taken of perceptions net of tax and social security.
                            ' PERC 10000, 51 of 1200, 52 of 300 and ValorPension 20 give 20% of
                            ' 8500 = 1700, against 2000 when TratamientoPension is 0.
                            DescuentoPension = ((Conceptos("PERC").Total - (Conceptos("51").Total + Conceptos("52").Total)) * Trabajador.ValorPension) / 100

                        End If

                    ElseIf Trabajador.TipoPension = 2 Then

                        DescuentoPension = Trabajador.ValorPension

                    End If

                End If


                ' Written unconditionally on the uncaptured path, replacing any earlier value of
                ' 55.
                Conceptos("55").Total = DescuentoPension

            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
