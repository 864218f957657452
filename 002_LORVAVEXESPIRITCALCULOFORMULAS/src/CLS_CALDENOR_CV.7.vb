' Computes payroll withholding concepts for one worker inside a shared CLS_COLLECTION_CONCEPTOS,
' where every concept is looked up by its code and the result is written to its Total. Most
' methods first calculate a value from other concepts' totals, tax tables or balance rows, and
' then let a manual capture (Capturado with Cap1, Cap2 or Cap3) replace it. Because they read each
' other's totals, call order matters: d_51J_IVA_CAUSADO_HONORARIOS_ must run before
' d_51F_IVA_RETENIDO_, and d_51x_REGLAMENTO_86_ zeroes ISR totals that d_51_ISPT_SA_ writes. Every
' method catches its own exceptions and shows them in a MessageBox, so a failure leaves the
' collection partly updated while the run carries on.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO.MODELS
Imports LORVAVEX.ESPIRIT.CALCULO.DATA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO

#Region "FORMULAS"



    ''' <summary>
    ''' Passes all five arguments unchanged to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto. None of
    ''' the Function members here assigns a return value, so callers get Nothing, and every result
    ''' lives in the concept collection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal Operacion As String)

        Try

            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the period's taxable pay PGR1 to a monthly amount and looks up tables 113, 114 and
    ''' 115 by that amount. It derives the monthly tax, subsidy and credit, scales each back to the
    ''' paid days, and nets them into 51 (when positive) or 51A (when zero or negative). Reads DNOM,
    ''' DPEND and PGR1, and writes IMP1, SUBS, SUBN, CRED, 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim DiasProyecta As Double
            DiasProyecta = gPARAMS02.DiasProyecta
            DiasProyecta = 30.4166

            Dim DIASPAGADOS As Double
            ' Paid days are the DNOM plus DPEND totals, and every monthly figure below is
            ' multiplied back by this count.
            DIASPAGADOS = mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total

            Dim PGR1 As Double
            PGR1 = mCONCEPTOS_("PGR1").Total
            Dim PGR1A As Double

            ' Period pay is turned into a monthly amount over 30.4166 days (365 / 12).
            ' Example: 1500 for 15 paid days gives 1500 / 15 * 30.4166 = 3041.66. Zero paid
            ' days give Infinity or NaN here; the projection is set to 0 before the tables.
            PGR1A = (PGR1 / DIASPAGADOS) * DiasProyecta

            ' The first non-zero of Cap1, Cap2, Cap3 wins and overwrites PGR1's stored Total, not
            ' just the local copy, so later readers of PGR1 see the captured pay. Example: Cap1 0,
            ' Cap2 1200 and 15 paid days give a Total of 1200 and a projection of 1200 / 15 *
            ' 30.4166 = 2433.33.
            If mCONCEPTOS_("PGR1").Cap1 <> 0 Then
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1
                PGR1A = (mCONCEPTOS_("PGR1").Total / DIASPAGADOS) * DiasProyecta

            ElseIf mCONCEPTOS_("PGR1").Cap2 <> 0 Then
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap2
                PGR1A = (mCONCEPTOS_("PGR1").Total / DIASPAGADOS) * DiasProyecta

            ElseIf mCONCEPTOS_("PGR1").Cap3 <> 0 Then
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap3
                PGR1A = (mCONCEPTOS_("PGR1").Total / DIASPAGADOS) * DiasProyecta

            End If
            '********************************************************************************************************************************************
            ' 38 130.52  ISR
            '********************************************************************************************************************************************
            If DIASPAGADOS = 0 Then PGR1A = 0
            ' All three table lookups are keyed on the same projected amount, which has been
            ' forced to 0 when there are no paid days.
            Dim TablaIsr113 As CLS_TABLAS_IMPUESTOS
            TablaIsr113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1A)

            Dim TablaIsr114 As CLS_TABLAS_IMPUESTOS
            TablaIsr114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1A)

            Dim TablaIsr115 As CLS_TABLAS_IMPUESTOS
            TablaIsr115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1A)

            Dim LimiteInferior113 As Double
            LimiteInferior113 = TablaIsr113.LimiteInferior
            Dim CuotaFija113 As Double
            CuotaFija113 = TablaIsr113.CuotaFija
            Dim porcEx113 As Double
            porcEx113 = TablaIsr113.Excedente / 100

            Dim Result113 As Double
            ' Bracket formula: the excess over the row's lower limit times its percentage, plus
            ' its fixed fee. Example: a projection of 3041.66 with a limit of 2000, 10% and a fee
            ' of 100 gives 1041.66 * 0.10 + 100 = 204.17.
            Result113 = (PGR1A - LimiteInferior113) * porcEx113 + CuotaFija113

            ' Converts the monthly tax back to the period. Example: 204.17 / 30.4166 * 15 paid
            ' days = 100.68.
            mCONCEPTOS_("IMP1").Total = (Result113 / DiasProyecta) * DIASPAGADOS

            ' IMP1's capture is honoured only when Capturado is set. PGR1, CRED and 51A instead
            ' take any non-zero Cap value whatever the flag.
            If mCONCEPTOS_("IMP1").Capturado = True Then
                If mCONCEPTOS_("IMP1").Cap1 <> 0 Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
                ElseIf mCONCEPTOS_("IMP1").Cap2 <> 0 Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap2
                ElseIf mCONCEPTOS_("IMP1").Cap3 <> 0 Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap3
                End If
            End If
            '*********************************************************************************************************************************************
            ' 84 25.71  SUBSIDIO DEFINITIVO
            '*********************************************************************************************************************************************
            Dim LimiteInferior114 As Double
            LimiteInferior114 = TablaIsr114.LimiteInferior
            Dim CuotaFija114 As Double
            CuotaFija114 = TablaIsr114.CuotaFija
            Dim porcEx114 As Double
            porcEx114 = TablaIsr114.Excedente / 100

            Dim Result114A As Double
            ' The subsidy applies both the table 113 and the table 114 percentages to the excess
            ' over the table 114 lower limit before adding the table 114 fixed fee.
            Result114A = (PGR1A - LimiteInferior114) * porcEx113 * porcEx114 + CuotaFija114

            Dim Result114 As Double
            ' gPARAMS02.FactorSubcidio splits the subsidy: SUBS receives the factored part and
            ' SUBN the remainder (Result114A - Result114). Both are prorated to paid days, so
            ' together they equal the unfactored amount for the period.
            Result114 = Result114A * gPARAMS02.FactorSubcidio

            mCONCEPTOS_("SUBS").Total = (Result114 / DiasProyecta) * DIASPAGADOS
            mCONCEPTOS_("SUBN").Total = ((PGR1A - LimiteInferior114) * porcEx113 * porcEx114 + CuotaFija114 - Result114) / DiasProyecta * DIASPAGADOS
            '*********************************************************************************************************************************************
            ' 87 524.20
            '*********************************************************************************************************************************************
            Dim CuotaFija115 As Double
            ' Only the fixed fee of the table 115 row is used; the credit has no percentage part
            ' and is just that fee prorated to paid days.
            CuotaFija115 = TablaIsr115.CuotaFija

            Dim Result115 As Double
            Result115 = CuotaFija115

            mCONCEPTOS_("CRED").Total = (Result115 / DiasProyecta) * DIASPAGADOS

            ' A captured CRED replaces the prorated credit with no Capturado check. The first
            ' non-zero of Cap1, Cap2, Cap3 applies.
            If mCONCEPTOS_("CRED").Cap1 <> 0 Then
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
            ElseIf mCONCEPTOS_("CRED").Cap2 <> 0 Then
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap2
            ElseIf mCONCEPTOS_("CRED").Cap3 <> 0 Then
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap3
            End If

            Dim ISR As Double
            ' The net uses the totals after their overrides, so a captured IMP1 or CRED feeds
            ' straight into 51 and 51A.
            ISR = mCONCEPTOS_("IMP1").Total - (mCONCEPTOS_("SUBS").Total + mCONCEPTOS_("CRED").Total)

            ' Example: IMP1 100.68, SUBS 30 and CRED 80 give -9.32, so 51 becomes 0 and 51A keeps
            ' -9.32 as a negative value. A net of exactly 0 also goes to 51A.
            If ISR > 0 Then
                mCONCEPTOS_("51").Total = ISR
                mCONCEPTOS_("51A").Total = 0
            Else
                mCONCEPTOS_("51").Total = 0
                mCONCEPTOS_("51A").Total = ISR
            End If

            ' 51 is overridden only when captured. The 51A override below is unconditional and
            ' replaces even the computed negative balance.
            If mCONCEPTOS_("51").Capturado = True Then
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
            MessageBox.Show("d_51_ISPT_SA_ " & "(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    'SubSidio al empleo: Habrá que enviarlo de manera mensual,
    'Excedente de subsidio: Aquí se mandan las horas extras del periodo
    'Crédito al salario: Post formulas
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes 51B for concepts 30, 21 and 29 whose Reglamento is 86, using a marginal rate.
        ' It adds each amount's 30-day share to a base monthly salary, divides the resulting rise
        ' in tax by that share, and applies the rate to the whole amount. The results are summed
        ' into 51B.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim EXI30E As Double
            Dim EXI21E As Double
            Dim EXI29E As Double
            Dim EXI12 As Double
            Dim AjusteAnual As Double
            Dim Porcentaje30 As Double
            Dim Porcentaje21 As Double
            Dim Porcentaje29 As Double
            Dim Porcentaje12 As Double
            Dim SBC As Double
            Dim SBC30 As Double
            Dim SBCMes As Double
            Dim DiasPeriodo As Integer
            Dim Exento As Double
            Dim IsprExento As Double
            Dim Gravado As Double
            Dim IsprGravado As Double
            Dim impuestoAnual113_ As New CLS_IMPUESTOS
            Dim impuestoAnualMes30 As New CLS_IMPUESTOS
            Dim impuestoAnualMes21 As New CLS_IMPUESTOS

            EXI29E = 0
            EXI30E = 0
            EXI21E = 0
            EXI12 = 0
            DiasPeriodo = 30

            ' The base is the daily wage times a fixed 30 days. Example: 250 * 30 = 7500.
            SBC = (mTRABAJADOR.SueldoDiario * DiasPeriodo)


            ' The tax on the base is computed once and then subtracted as the baseline for all
            ' three concepts.
            impuestoAnual113_.CalculoReglamento113SinSubsEmp_(SBC)
            '********************************************************************************************************************************************
            ' 30 EXCEDENTE DE HORAS EXTRAS MAYOR A LAS PERMITIDAS  
            '********************************************************************************************************************************************
            If mCONCEPTOS_("30").Reglamento = 86 Then
                ' A captured 51B supplies concept 30's part straight from its Cap1 and skips the
                ' calculation.
                If mCONCEPTOS_("51B").Capturado = True Then
                    EXI30E = mCONCEPTOS_("51B").Cap1
                Else
                    ' Example: a 30 Total of 4000 minus an EX30 of 350 gives 3650, and 3650 / 365
                    ' * 30 = 300, so the raised base is 7800. If the tax rises by 30, the rate is
                    ' 0.10 and EXI30E = 3650 * 0.10 = 365.
                    Exento = mCONCEPTOS_("30").Total - mCONCEPTOS_("EX30").Total
                    Gravado = Exento / 365 * DiasPeriodo
                    SBC30 = SBC + Gravado

                    impuestoAnualMes30.CalculoReglamento113SinSubsEmp_(SBC30)
                    IsprGravado = impuestoAnualMes30.ISPT - impuestoAnual113_.ISPT

                    ' A zero share means a zero amount, so the division is skipped and the part is
                    ' 0.
                    If Gravado <> 0 Then
                        Porcentaje30 = IsprGravado / Gravado
                        EXI30E = Exento * Porcentaje30
                    Else
                        EXI30E = 0
                    End If

                    ' Concept 30's part drops to 0 when 890Z or 590Z is captured and either has a
                    ' non-zero Cap1. VB's And/Or do not short-circuit, so all four properties are
                    ' always read.
                    If (mCONCEPTOS_("890Z").Capturado Or mCONCEPTOS_("590Z").Capturado) And (mCONCEPTOS_("890Z").Cap1 <> 0 Or mCONCEPTOS_("590Z").Cap1 <> 0) Then EXI30E = 0

                End If
            Else
                EXI30E = 0
            End If
            '********************************************************************************************************************************************
            ' 21 PRIMA DOMINICAL  18.25 
            '********************************************************************************************************************************************
            If mCONCEPTOS_("21").Reglamento = 86 Then
                ' Same scheme as concept 30, with EX21 deducted and no 51B capture shortcut.
                Exento = mCONCEPTOS_("21").Total - mCONCEPTOS_("EX21").Total
                Gravado = Exento / 365 * DiasPeriodo
                SBCMes = SBC + Gravado

                impuestoAnualMes21.CalculoReglamento113SinSubsEmp_(SBCMes)
                IsprGravado = impuestoAnualMes21.ISPT - impuestoAnual113_.ISPT

                If Gravado <> 0 Then
                    Porcentaje21 = IsprGravado / Gravado
                    EXI21E = Exento * Porcentaje21
                Else
                    EXI21E = 0
                End If
            Else
                EXI21E = 0
            End If
            '********************************************************************************************************************************************
            ' 29 ISR ANUAL MES 120.77  
            '********************************************************************************************************************************************
            If mCONCEPTOS_("29").Reglamento = 86 Then
                ' Concept 29 deducts no exempt concept, so its whole Total is used.
                Exento = mCONCEPTOS_("29").Total

                Gravado = Exento / 365 * DiasPeriodo
                SBCMes = SBC + Gravado

                ' Reuses the object from concept 21. Its ISPT is overwritten, but concept 21's
                ' result has already been kept in EXI21E.
                impuestoAnualMes21.CalculoReglamento113SinSubsEmp_(SBCMes)
                IsprGravado = impuestoAnualMes21.ISPT - impuestoAnual113_.ISPT

                If Gravado <> 0 Then
                    Porcentaje29 = IsprGravado / Gravado
                    EXI29E = Exento * Porcentaje29
                Else
                    EXI29E = 0
                End If
            Else
                EXI29E = 0
            End If
            '********************************************************************************************************************************************
            ' 12 ISR 712   PARTE EXENTA
            '********************************************************************************************************************************************
            If mCONCEPTOS_("51B").Capturado = True Then
                ' Under capture only Cap1 is used, and the three computed parts are discarded.
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
            Else
                ' EXI12 stays 0 in this method, so 51B is the sum of the three parts, with a
                ' negative sum clamped to 0.
                mCONCEPTOS_("51B").Total = EXI30E + EXI21E + EXI29E + EXI12
                If mCONCEPTOS_("51B").Total < 0 Then mCONCEPTOS_("51B").Total = 0
            End If

            ' In periods where IsEspecial is true and IsEspecial2 is false, this clears 51A, 51,
            ' IMP1 and CRED. The clearing holds only if d_51_ISPT_SA_ does not run again
            ' afterwards.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                mCONCEPTOS_("51A").Total = 0
                mCONCEPTOS_("51").Total = 0
                mCONCEPTOS_("IMP1").Total = 0
                mCONCEPTOS_("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CALDENOR_CV.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Fills 51C. When it is captured, the first non-zero of Cap1, Cap2, Cap3 is used, and all
        ' zeros reset the Total to 0. Otherwise it applies the effective tax rate of a full
        ' month's salary to the PGR3 total.
        Try
            Dim diastrab As Integer
            Dim Salario_SalMin As Double
            Dim DiasTrab_SalMin As Double
            Dim Impuesto As Double
            Dim ISR As Double = 0
            Dim ImpuestoAPagar As Double
            Dim impuestoAMes_ As New CLS_IMPUESTOS

            Dim PA51C_ As CLS_CONCEPTO

            PA51C_ = mCONCEPTOS("51C")

            If PA51C_.Capturado = True Then
                If PA51C_.Cap1 <> 0 Then
                    PA51C_.Total = PA51C_.Cap1
                ElseIf PA51C_.Cap2 <> 0 Then
                    PA51C_.Total = PA51C_.Cap2
                ElseIf PA51C_.Cap3 <> 0 Then
                    PA51C_.Total = PA51C_.Cap3
                Else
                    PA51C_.Total = 0
                End If
            Else
                ' The month's length comes from the period's start date, so a period starting in
                ' February uses 28 or 29 days.
                diastrab = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) ' Aqui los dias del mes que se esta trabajando
                Salario_SalMin = mTRABAJADOR.SueldoDiario * diastrab

                impuestoAMes_.CalculoReglamento113SinSubsEmp_(Salario_SalMin)

                ' Effective rate is monthly tax / monthly salary. Example: a daily wage of 200
                ' over 31 days gives 6200. A tax of 620 gives a rate of 0.10, and a PGR3 total
                ' of 1500 gives 150. A zero daily wage leaves the rate at 0.
                If Salario_SalMin <> 0 Then ISR = impuestoAMes_.ISPT / Salario_SalMin
                ' The PGR3 total, not a day count, is the base the rate multiplies.
                DiasTrab_SalMin = mCONCEPTOS("PGR3").Total
                ImpuestoAPagar = DiasTrab_SalMin * ISR


                ' A negative amount goes to concept 800 as a positive value, with 51C set to 0.
                ' Otherwise 51C takes the amount and 800 is left untouched.
                If ImpuestoAPagar < 0 Then
                    mCONCEPTOS("800").Total = ImpuestoAPagar * -1
                    PA51C_.Total = 0
                Else
                    PA51C_.Total = ImpuestoAPagar
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Routes a captured 51D Cap1 by its sign: a negative value goes to 890Z as a positive
        ' amount and a positive value goes to 590Z. Example: Cap1 -250 sets 890Z to 250. Cap2 and
        ' Cap3 are not routed.
        Try
            Dim cto51D As CLS_CONCEPTO
            cto51D = mCONCEPTOS("51D")
            If cto51D.Capturado Then
                If cto51D.Cap1 <> 0 Then
                    If cto51D.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = cto51D.Cap1 * (-1)
                    ElseIf cto51D.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = cto51D.Cap1
                    End If

                End If


                ' Clearing every 51D field and Capturado consumes the capture once. A later call
                ' finds Capturado false and changes nothing, and 890Z or 590Z keeps the routed
                ' value.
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

    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Applies the first non-zero of Cap1, Cap2, Cap3 to 51B with no Capturado check. If all
        ' are zero, the Total already computed, for example by d_51x_REGLAMENTO_86_, is kept.
        Try


            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("51B").Cap1 <> 0 Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1

            ElseIf mCONCEPTOS_("51B").Cap2 <> 0 Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap2
            ElseIf mCONCEPTOS_("51B").Cap3 <> 0 Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Fills 51C from balance rows unless a manual value is captured.
        Try
            Dim Saldo As CLS_SALDOS
            Dim Ajuste As Double

            ' A captured 51C takes Cap1, or 0, and returns at once, leaving the balances and
            ' 51C.Saldo untouched.
            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
                Exit Function
            End If

            ' A Nothing collection means no balance rows are applied, and the Total stays as it
            ' was.
            If Not mSALDOS Is Nothing Then
                For Each Saldo In mSALDOS
                    If Saldo.ClaveConcepto = "51C" Then
                        Ajuste = Saldo.Saldo - Saldo.Descuento
                        ' Adds to whatever 51C already holds. Example: a balance of 500 with a
                        ' deduction of 200 adds 200 and leaves 300; a balance of 150 with 200 adds
                        ' 150 and leaves 0. With several 51C rows the Total sums them all, while
                        ' Saldo keeps only the last row's remainder.
                        mCONCEPTOS("51C").Total += IIf(Ajuste > 0, Saldo.Descuento, Saldo.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(Ajuste > 0, Ajuste, 0)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Any non-zero Cap of 51E replaces its Total, tried in Cap1, Cap2, Cap3 order with no
        ' Capturado check. All zeros leave the existing Total.
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("51E").Cap1 <> 0 Then
                mCONCEPTOS_("51E").Total = mCONCEPTOS_("51E").Cap1
            ElseIf mCONCEPTOS_("51E").Cap2 <> 0 Then
                mCONCEPTOS_("51E").Total = mCONCEPTOS_("51E").Cap2
            ElseIf mCONCEPTOS_("51E").Cap3 <> 0 Then
                mCONCEPTOS_("51E").Total = mCONCEPTOS_("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    'TODOS LOS CALCULOS DE LOS CONCEPTOS, LOS SALDOS DE SUBSIDIO Y AJUSTE DE SUBSIDIO SE OBTIENEN EN OTRA FORMA.
    'LOS CALCULOS DEL ISR Y SUS SALDOS EN REGLAMENTO 86
    '------------------------------------------------------------------
    ' FUNCIONES QUE SE AUTOMATIZAN PARA LEER TODAS LAS FORMULAS DE 1 SOLA VEZ
    '01/02/2010
    '------------------------------------------------------------------
    'INICIALIZA LOS SALDOS Y CONCEPTOS QUE IMPACTAN AL ISPT
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Under capture the Total takes Cap1 only, ignoring Cap2 and Cap3.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("51B").Capturado = True Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
            End If
            ' Exento and Gravado are reset on every call, captured or not. The 51C, 51D, 51E, 51H
            ' and 51I methods follow the same pattern.
            mCONCEPTOS_("51B").Exento = 0
            mCONCEPTOS_("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern for 51C: Cap1 when captured, then both splits cleared.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCONCEPTOS_("51C").Capturado = True Then mCONCEPTOS_("51C").Total = mCONCEPTOS_("51C").Cap1
            mCONCEPTOS_("51C").Exento = 0
            mCONCEPTOS_("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    '***************************************************************
    '51D POR CALCULAR ISR PAGADO DE MAS, PAGADO DE MENOS 
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern for 51D. d_51D_AjusteAnualIspt clears the capture, so running it first
        ' leaves this with nothing to copy.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("51D").Capturado = True Then
                mCONCEPTOS_("51D").Total = mCONCEPTOS_("51D").Cap1
            End If
            mCONCEPTOS_("51D").Exento = 0
            mCONCEPTOS_("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern for 51E.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("51E").Capturado = True Then
                mCONCEPTOS_("51E").Total = mCONCEPTOS_("51E").Cap1
            End If
            mCONCEPTOS_("51E").Exento = 0
            mCONCEPTOS_("51E").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    '51G	ISR HONORARIOS
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets 51G to a tenth of the 01A total with no capture check, so any manual 51G value is
        ' overwritten. 01A must already be computed. Example: 10000 gives 1000.
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS_ = mCONCEPTOS

            Dim mPERIODO_ As CLS_PERIODO
            mPERIODO_ = mPERIODO

            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
            mANUALES_ = mANUALES

            Dim Total As Double
            Dim Total01A As Double

            Dim Impuesto01A As Double
            Total01A = mCONCEPTOS_("01A").Total
            Impuesto01A = Total01A * 0.1
            mCONCEPTOS_("51G").Total = Impuesto01A


        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same capture-then-clear pattern for 51H.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCONCEPTOS_("51H").Capturado = True Then mCONCEPTOS_("51H").Total = mCONCEPTOS_("51H").Cap1
            mCONCEPTOS_("51H").Exento = 0
            mCONCEPTOS_("51H").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same capture-then-clear pattern for 51I.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("51I").Capturado = True Then mCONCEPTOS_("51I").Total = mCONCEPTOS_("51I").Cap1
            mCONCEPTOS_("51I").Exento = 0
            mCONCEPTOS_("51I").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' A captured 51J takes Cap1. Otherwise it is 16% of the 01A total, negated.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("51J").Capturado = True Then
                mCONCEPTOS_("51J").Total = mCONCEPTOS_("51J").Cap1
            Else
                ' Example: a 01A total of 10000 gives -1600.
                mCONCEPTOS_("51J").Total = (mCONCEPTOS_("01A").Total * 0.16) * -1
            End If
            mCONCEPTOS_("51J").Exento = 0
            mCONCEPTOS_("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function


    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' 51F reads 51J's Total, so it must run after d_51J_IVA_CAUSADO_HONORARIOS_ in the same
        ' pass.
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("51F").Capturado = True Then
                mCONCEPTOS_("51F").Total = mCONCEPTOS_("51F").Cap1
            Else
                ' Two thirds of 51J with the sign flipped. Example: a 51J of -1600 gives 1066.67;
                ' a captured positive 51J would make 51F negative.
                mCONCEPTOS_("51F").Total = ((mCONCEPTOS_("51J").Total / 3) * 2) * -1
            End If
            mCONCEPTOS_("51F").Exento = 0
            mCONCEPTOS_("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
