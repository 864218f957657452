' Computes payroll income-tax withholding (ISPT), the employment subsidy and the salary credit for
' one worker and one period. Every method reads the worker, the period and a concept collection,
' and writes its results into the Total of concepts keyed by code, such as IMP1, CRED, SUBS, 51,
' 51A, 51B, 51C and 51E, instead of returning a value. Across the methods, an amount captured by
' the user in Cap1, Cap2 or Cap3 replaces the computed figure; where all three are read, the first
' nonzero one wins. d_51x_REGLAMENTO_86_ clears 51, 51A, IMP1 and CRED in special periods, so that
' clearing only holds if no ISPT method runs after it. Each method catches its own exceptions and
' shows them in a MessageBox, so the Totals written before the failure stay as they are.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO

#Region "CALCULO DE I.S.P.T."

#Region "I.S.P.T. MINONO"

    ''' <summary>
    ''' Projects the worker's taxable income to a full month, applies the monthly tables, and
    ''' spreads the monthly tax and credit over the current period's days. Month-end periods settle
    ''' the difference against the amounts already withheld this month. The net result goes to 51
    ''' (tax to withhold) or 51A (tax in the worker's favour).
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTablaImpuestos113 As CLS_TABLAS_IMPUESTOS
        Dim mTablaImpuestos114 As CLS_TABLAS_IMPUESTOS
        Dim mTablaImpuestos115 As CLS_TABLAS_IMPUESTOS

        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim mPeriodosRestantes As Double

        Dim mDiasPagoImpuesto As Integer

        Dim mFactorSubsidio As Double
        Dim mDiasBase As Double
        Dim mDiasEmitidos As Integer
        Dim mFactorAplica As Double

        Dim mPercepcionGravada As Double

        Dim mImpuestoCalculado As Double
        Dim mSubsidioCalculado As Double
        Dim mSubsidioNoPagado As Double
        Dim mImpuestoAPagar As Double
        Dim mFactorPago As Integer
        Dim mDiasPagoTotal As Double
        Dim mDiasEmitidosTotal As Double
        Dim mPeriodosRestantesMes As Double
        Dim mFactorMensual As Integer

        Dim mCreditoCalculado As Double

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            mANUALES_ = mANUALES

            'Para obtener el numero de periodos que faltan en el mes
            mPeriodosRestantesMes = mPERIODO_.SecuenciasMes - mPERIODO_.SecuenciaActual + 1

            'SI el periodos restantes es = a 0 se pone en 1 para que salga el calculo 
            If mPeriodosRestantesMes <= 0 Then mPeriodosRestantesMes = 1

            'Obteniendo el Factor de Pago
            mFactorPago = IIf(mPERIODO_.Categoria = "SEMANAL", 7, 15)


            ' Days still to be paid after the current period, used to project salary; 0 at
            ' month-end. Any category other than "SEMANAL" counts 15 days per period. Example: a
            ' fortnightly period with SecuenciasMes 2 and SecuenciaActual 1 gives 2 remaining
            ' periods, 2 * 15 = 30, minus the current 15 = 15 days still to come.
            mDiasPagoTotal = IIf(mPERIODO_.IsMesFin, 0, mPeriodosRestantesMes * mFactorPago)

            If (mDiasPagoTotal > 0) Then
                mDiasPagoTotal = mDiasPagoTotal - mFactorPago
            End If

            ' Days from the current period to the end of the month, including this one. Outside
            ' month-end at least one period remains, so this is at least 7 or 15, and the
            ' divisions below that use it only run outside month-end.
            mDiasEmitidosTotal = IIf(mPERIODO_.IsMesFin, 0, mPeriodosRestantesMes * mFactorPago)
            ' Nominal days in the month, e.g. 2 fortnights * 15 = 30 or 4 weeks * 7 = 28. It is
            ' used only to scale a month-end 51A.
            mFactorMensual = mPERIODO_.SecuenciasMes * mFactorPago

            ' Days worked in this period: valid days plus the SEPD and vacation day counts.
            mDiasBase = mCONCEPTOS_.Item("DVIG").Total + _
                       mCONCEPTOS_.Item("SEPD").Total + _
                       mCONCEPTOS_.Item("DVAC").Total

            ' Days already issued this month plus this period's days. The variable is Integer, so
            ' the Double sum is rounded on assignment.
            mDiasEmitidos = mDiasBase + _
                            mANUALES_.Item("DVIG").AcumuladoMensual + _
                            mANUALES_.Item("SEPD").AcumuladoMensual + _
                             mANUALES_.Item("DVAC").AcumuladoMensual
            'ISPT PROYECTADO

            'HACEMOS UN CHECK PARA VER SI ESTA CAPTURADO LA PERCEPCION GRAVADA DE CUALQUIER CAPTURA  
            If mCONCEPTOS_.Item("PGR1").Capturado Then

                ' A captured taxable income is taken as the whole monthly base as it stands,
                ' without adding the month's accumulated amount or the projected salary.
                mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Cap1

                mPercepcionGravada = mCONCEPTOS_.Item("PGR1").Total
            Else


                ' Monthly projection: this period's taxable income, plus what was taxed earlier
                ' this month, plus the daily salary for the days still to come. Example: 1500 now
                ' + 0 accumulated + 100 * 15 days = 3000.
                mPercepcionGravada = mCONCEPTOS_.Item("PGR1").Total + _
                                     mANUALES_.Item("PGR1").AcumuladoMensual + _
                                     mTRABAJADOR_.SueldoDiario * mDiasPagoTotal


            End If


            'HAY PERCEPCIN GRAVADA PARA CALCULAR
            If mCONCEPTOS_.Item("PGR1").Total > 0 Then

                ' All three tables are looked up by the projected monthly base. The 113 table
                ' drives the tax and the 115 table drives the credit. The gate above checks this
                ' period's PGR1 Total, not the projection, so a period with no taxable income
                ' skips the calculation even when earlier periods had some.
                mTablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercepcionGravada)
                mTablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercepcionGravada)
                mTablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercepcionGravada)


                '            I.S.P.T.


                If mCONCEPTOS_.Item("IMP1").Capturado Then
                    ' A captured tax replaces the whole calculation, including the proration
                    ' below.
                    mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap1
                Else
                    Dim mLimiteInferior113 As Double
                    Dim mCuotaFija113 As Double
                    Dim mExcedente113 As Double

                    mLimiteInferior113 = mTablaImpuestos113.LimiteInferior
                    mCuotaFija113 = mTablaImpuestos113.CuotaFija
                    mExcedente113 = mTablaImpuestos113.Excedente / 100
                    ' Marginal table tax. Example: base 3000, lower limit 2000, rate 10 and fixed
                    ' fee 50 give 1000 * 0.10 + 50 = 150 for the month. Categories other than
                    ' SEMANAL and QUINCENAL leave IMP1 unchanged.
                    mImpuestoCalculado = (mPercepcionGravada - mLimiteInferior113) * mExcedente113 + mCuotaFija113


                    ' At month-end the weekly tax is the monthly tax minus what was already
                    ' withheld this month. Earlier in the month the outstanding amount is spread
                    ' by days: it is divided by the days still to issue and multiplied by this
                    ' period's days.
                    If mPERIODO_.Categoria = "SEMANAL" Then
                        If mPERIODO_.IsMesFin Then
                            If mDiasEmitidos + mDiasBase = 0 Then
                                mCONCEPTOS_.Item("IMP1").Total = 0
                            Else
                                mCONCEPTOS_.Item("IMP1").Total = mImpuestoCalculado - mANUALES_.Item("IMP1").AcumuladoMensual
                            End If

                        Else
                            If mDiasEmitidos + mDiasBase = 0 Then
                                mCONCEPTOS_.Item("IMP1").Total = 0
                            Else
                                ' Example: a monthly tax of 150 with 30 already withheld and 21
                                ' days still to issue, of which this week has 7, gives (150 - 30)
                                ' / 21 * 7 = 40.
                                mCONCEPTOS_.Item("IMP1").Total = (mImpuestoCalculado - mANUALES_.Item("IMP1").AcumuladoMensual) / mDiasEmitidosTotal * mDiasBase
                            End If
                        End If
                    End If


                    ' The fortnightly branch settles month-end the same way as the weekly branch.
                    If mPERIODO_.Categoria = "QUINCENAL" Then
                        If mPERIODO_.IsMesFin Then
                            If mDiasEmitidos + mDiasBase = 0 Then
                                mCONCEPTOS_.Item("IMP1").Total = 0
                            Else
                                mCONCEPTOS_.Item("IMP1").Total = mImpuestoCalculado - mANUALES_.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If mDiasEmitidos + mDiasBase = 0 Then
                                mCONCEPTOS_.Item("IMP1").Total = 0
                            Else
                                ' Unlike the weekly case, the month's accumulated tax is not
                                ' subtracted here. Example: 150 / 30 * 15 = 75.
                                mCONCEPTOS_.Item("IMP1").Total = (mImpuestoCalculado / mDiasEmitidosTotal) * mDiasBase
                            End If
                        End If
                    End If
                End If

                'CREDITO AL SALARIO
                If mCONCEPTOS_.Item("CRED").Capturado Then
                    mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap1
                Else

                    ' The credit is the fixed fee of the 115 table row for the projected base. It
                    ' follows the same month-end and proration rules as the tax, including the
                    ' difference between the weekly and fortnightly cases.
                    mCreditoCalculado = mTablaImpuestos115.CuotaFija

                    If mCreditoCalculado > 0 Then
                        If mPERIODO_.Categoria = "SEMANAL" Then
                            If mPERIODO_.IsMesFin Then
                                If mDiasEmitidos + mDiasBase = 0 Then
                                    mCONCEPTOS_.Item("CRED").Total = 0
                                Else
                                    mCONCEPTOS_.Item("CRED").Total = mCreditoCalculado - mANUALES_.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If mDiasEmitidos + mDiasBase = 0 Then
                                    mCONCEPTOS_.Item("CRED").Total = 0
                                Else
                                    mCONCEPTOS_.Item("CRED").Total = ((mCreditoCalculado - mANUALES_.Item("CRED").AcumuladoMensual) / mDiasEmitidosTotal) * mDiasBase
                                End If

                            End If
                        End If

                        If mPERIODO_.Categoria = "QUINCENAL" Then
                            If mPERIODO_.IsMesFin Then
                                If mDiasEmitidos + mDiasBase = 0 Then
                                    mCONCEPTOS_.Item("CRED").Total = 0
                                Else
                                    mCONCEPTOS_.Item("CRED").Total = mCreditoCalculado - mANUALES_.Item("CRED").AcumuladoMensual
                                End If


                            Else
                                If mDiasEmitidos + mDiasBase = 0 Then
                                    mCONCEPTOS_.Item("CRED").Total = 0
                                Else
                                    mCONCEPTOS_.Item("CRED").Total = (mCreditoCalculado / mDiasEmitidosTotal) * mDiasBase
                                End If
                            End If
                        End If
                    Else
                        ' When the table gives no credit, any credit already paid this month is
                        ' posted back as a negative amount. Example: 40 accumulated gives a CRED
                        ' of -40.
                        mCONCEPTOS_.Item("CRED").Total = 0
                        'AQUI PODRIAMOS CHECAR LOS SALDOS A FAVOR DE CREDITO AL SALARIO
                        If mANUALES_.Item("CRED").AcumuladoMensual > 0 Then
                            mCONCEPTOS_.Item("CRED").Total = mANUALES_.Item("CRED").AcumuladoMensual * -1
                        End If

                    End If

                End If

            Else

                'NO HAY PERCEPCiN GRAVADA LO TOTALIZAMOS EN CERO (0)
                mCONCEPTOS_.Item("IMP1").Total = 0
                mCONCEPTOS_.Item("CRED").Total = 0

            End If


            ' Net position: the tax minus the credit. A positive value is withheld and a negative
            ' value is owed to the worker.
            mImpuestoAPagar = mCONCEPTOS_.Item("IMP1").Total - mCONCEPTOS_.Item("CRED").Total


            ' An exactly zero net leaves both 51 and 51A as they were before this call.
            If mImpuestoAPagar > 0 Then
                mCONCEPTOS_.Item("51").Total = mImpuestoAPagar
                mCONCEPTOS_.Item("51A").Total = 0
            ElseIf mImpuestoAPagar < 0 Then
                mCONCEPTOS_.Item("51").Total = 0
                'ISPT A Favor
                mCONCEPTOS_.Item("51A").Total = mImpuestoAPagar
            End If

            ' Outside month-end no balance in the worker's favour is posted. The credit is set
            ' equal to the tax so that the net is zero until the month closes.
            If (Not mPERIODO_.IsMesFin) And (mCONCEPTOS_.Item("51A").Total <> 0) Then
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = 0
                mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("IMP1").Total
            End If

            ' At month-end a negative 51A is scaled by the share of the month actually worked:
            ' accumulated valid days plus accumulated SEPD days plus this period's days, over the
            ' nominal month. Example: -60 / 30 * 15 = -30. Accumulated vacation days are not
            ' counted in this ratio.
            If mPERIODO_.IsMesFin And (mCONCEPTOS_.Item("51A").Total < 0) Then


                'SE AGREGO ESFUERZO PARA LOS COMPLEMENTOS DE ISPT A FAVOR 

                mCONCEPTOS_.Item("51A").Total = (mCONCEPTOS_.Item("51A").Total / mFactorMensual) * _
                        (mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("SEPD").AcumuladoMensual + mDiasBase)
            End If

            ' A captured 51 replaces the computed one and cancels any balance in favour.
            If mCONCEPTOS_.Item("51").Capturado Then

                If mCONCEPTOS_.Item("51").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap1
                ElseIf mCONCEPTOS_.Item("51").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap2
                ElseIf mCONCEPTOS_.Item("51").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap3
                End If

                mCONCEPTOS_.Item("51A").Total = 0

            End If

            ' This runs after the 51 capture, so if both are captured, 51A keeps its captured
            ' value and 51 ends at 0.
            If mCONCEPTOS_.Item("51A").Capturado Then


                If mCONCEPTOS_.Item("51A").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap1
                ElseIf mCONCEPTOS_.Item("51A").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap2
                ElseIf mCONCEPTOS_.Item("51A").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap3
                End If

                mCONCEPTOS_.Item("51").Total = 0

            End If


        Catch ex As Exception

            ' The message includes the worker's key so that the failing record can be found in a
            ' batch.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR_.Clave.Trim() & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Monthly calculation with subsidy. It scales the period's taxable income to a 30.4166-day
    ''' month and applies the monthly tables. It then prorates the tax, subsidy and credit back to
    ''' the period's days and nets them into 51 or 51A. Unlike the projected method above, it uses
    ''' no monthly accumulated amounts.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTablaImpuestos113 As CLS_TABLAS_IMPUESTOS
        Dim mTablaImpuestos114 As CLS_TABLAS_IMPUESTOS
        Dim mTablaImpuestos115 As CLS_TABLAS_IMPUESTOS

        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO

        Dim mDiasAplica As Double
        Dim mDiasBaseMensuales As Double

        Dim mDiasPagoSubsidio As Double

        Dim mFactorProyectaSubsidio As Double
        Dim mFactorAplica As Double

        Dim mPercepcionGravada As Double

        Dim mImpuestoCalculado As Double
        Dim mSubsidioCalculado As Double
        Dim mSubsidioNoPagado As Double
        Dim mImpuestoAPagar As Double
        Dim mSubsidioAplicaProporcional As Double


        Dim mCreditoCalculado As Double

        Dim mDT As DataTable

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO

            mDiasPagoSubsidio = gPARAMS02.DiasProyecta

            'VAR DIASPAGO EN 30.4166 ISPT
            mDiasPagoSubsidio = 30.4166

            ' Days in this period used for the proration: nominal days plus pending days.
            mDiasBaseMensuales = mCONCEPTOS_.Item("DNOM").Total + _
                               mCONCEPTOS_.Item("DPEND").Total


            ' Scales the period's taxable income to a month. Example: 3000 over 15 days gives 3000
            ' / 15 * 30.4166 = 6083.32. With zero days the monthly base is taken as 0 after the
            ' captures below.
            mPercepcionGravada = mCONCEPTOS_.Item("PGR1").Total / mDiasBaseMensuales * mDiasPagoSubsidio

            'SI TIENE LA CANTIDAD CAPTURADA
            If mCONCEPTOS_.Item("PGR1").Cap1 <> 0 Then
                ' A captured taxable income replaces the Total, and the monthly base is recomputed
                ' from it with the same scaling.
                mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Cap1
                mPercepcionGravada = mCONCEPTOS_.Item("PGR1").Total / mDiasBaseMensuales * mDiasPagoSubsidio
            ElseIf mCONCEPTOS_.Item("PGR1").Cap2 <> 0 Then
                mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Cap2
                mPercepcionGravada = mCONCEPTOS_.Item("PGR1").Total / mDiasBaseMensuales * mDiasPagoSubsidio
            ElseIf mCONCEPTOS_.Item("PGR1").Cap3 <> 0 Then
                mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Cap3
                mPercepcionGravada = mCONCEPTOS_.Item("PGR1").Total / mDiasBaseMensuales * mDiasPagoSubsidio
            End If

            If mDiasBaseMensuales = 0 Then mPercepcionGravada = 0


            ' Each table row is chosen by the monthly base; with zero days the row is the one for
            ' 0.
            mTablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercepcionGravada)
            mTablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercepcionGravada)
            mTablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercepcionGravada)


            '            I.S.P.T.

            Dim mLimiteInferior113 As Double
            Dim mCuotaFija113 As Double
            Dim mExcedente113 As Double

            mLimiteInferior113 = mTablaImpuestos113.LimiteInferior
            mCuotaFija113 = mTablaImpuestos113.CuotaFija
            mExcedente113 = mTablaImpuestos113.Excedente / 100
            ' The tax is computed on the monthly base and then cut back to the period's days.
            ' Example: a monthly tax of 300 over 15 days gives 300 / 30.4166 * 15 ≈ 147.95.
            mImpuestoCalculado = (mPercepcionGravada - mLimiteInferior113) * mExcedente113 + mCuotaFija113

            'SACAMOS LO PROPORCIONAL
            mCONCEPTOS_.Item("IMP1").Total = (mImpuestoCalculado / mDiasPagoSubsidio) * mDiasBaseMensuales

            'SI HAY CANTIDAD CAPTURADA DEL I.S.P.T.

            If mCONCEPTOS_.Item("IMP1").Capturado Then

                ' Captures are checked only if IMP1 is flagged as captured; the first nonzero of
                ' Cap1, Cap2 and Cap3 replaces the prorated tax.
                If mCONCEPTOS_.Item("IMP1").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap1
                ElseIf mCONCEPTOS_.Item("IMP1").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap2
                ElseIf mCONCEPTOS_.Item("IMP1").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap3
                End If

            End If


            ''SUBSIDIO AL EMPLEO
            Dim mLimiteInferior114 As Double
            Dim mCuotaFija114 As Double
            Dim mExcedente114 As Double

            ' Subsidy table row. The formula below multiplies the excess over its lower limit by
            ' both the 113 rate and the 114 rate, then adds the 114 fixed fee.
            mLimiteInferior114 = mTablaImpuestos114.LimiteInferior
            mCuotaFija114 = mTablaImpuestos114.CuotaFija
            mExcedente114 = mTablaImpuestos114.Excedente / 100

            'EN UNA SOLA FORMULA
            mSubsidioCalculado = ((mPercepcionGravada - mLimiteInferior114) * mExcedente113 * mExcedente114 + mCuotaFija114) * gPARAMS02.FactorSubcidio


            'AQUI HACEMOS UNA SENCILLA SUMA, SINO PASA DE 30 NO DEBE RESTAR
            'DILEMA DEL FACTOR, SUELDO ALTO FACTOR = 0.5 SUELDO MINIMO FACTOR = 1

            'EL SUBSIDIO PASA DE MANERA PROPORCIONAL
            mCONCEPTOS_.Item("SUBS").Total = (mSubsidioCalculado / mDiasPagoSubsidio) * mDiasBaseMensuales
            ' SUBS is the subsidy after gPARAMS02.FactorSubcidio is applied. SUBN is the part of
            ' the full subsidy that the factor withholds. Example: a full monthly subsidy of 200
            ' with factor 0.5 gives 100 each for SUBS and SUBN before proration.
            mCONCEPTOS_.Item("SUBN").Total = (((mPercepcionGravada - mLimiteInferior114) * mExcedente113 * mExcedente114 + mCuotaFija114 - mSubsidioCalculado) / mDiasPagoSubsidio) * mDiasBaseMensuales

            'CREDITO AL SALARIO
            mCreditoCalculado = mTablaImpuestos115.CuotaFija
            ' The credit is prorated from the 115 fixed fee. The captures that follow replace it
            ' whether or not CRED is flagged as captured.
            mCONCEPTOS_.Item("CRED").Total = (mCreditoCalculado / mDiasPagoSubsidio) * mDiasBaseMensuales

            If mCONCEPTOS_.Item("CRED").Cap1 <> 0 Then
                mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap1
            ElseIf mCONCEPTOS_.Item("CRED").Cap2 <> 0 Then
                mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap2
            ElseIf mCONCEPTOS_.Item("CRED").Cap3 <> 0 Then
                mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap3
            End If

            ' Net position: the tax minus the subsidy and the credit. Example: a tax of 148,
            ' subsidy 50 and credit 20 give 78 in 51.
            mImpuestoAPagar = mCONCEPTOS_.Item("IMP1").Total - (mCONCEPTOS_.Item("SUBS").Total + mCONCEPTOS_.Item("CRED").Total)

            ' Here a zero net falls into the Else branch, so both 51 and 51A end at 0.
            If mImpuestoAPagar > 0 Then
                mCONCEPTOS_.Item("51").Total = mImpuestoAPagar
                mCONCEPTOS_.Item("51A").Total = 0
            Else
                mCONCEPTOS_.Item("51").Total = 0
                'ISPT A Favor
                mCONCEPTOS_.Item("51A").Total = mImpuestoAPagar
            End If

            ' A captured 51 replaces the computed value but, unlike the projected method, leaves
            ' 51A as computed.
            If mCONCEPTOS_.Item("51").Capturado Then

                If mCONCEPTOS_.Item("51").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap1
                ElseIf mCONCEPTOS_.Item("51").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap2
                ElseIf mCONCEPTOS_.Item("51").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap3
                End If

            End If

            ' 51A captures are read without checking the captured flag; the first nonzero Cap
            ' wins.
            If mCONCEPTOS_.Item("51A").Cap1 <> 0 Then
                mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap1
            ElseIf mCONCEPTOS_.Item("51A").Cap2 <> 0 Then
                mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap2
            ElseIf mCONCEPTOS_.Item("51A").Cap3 <> 0 Then
                mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap3
            End If


        Catch ex As Exception

            ' The message names the method and the worker's key.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR_.Clave.Trim() & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes the extra ISPT that payments for concepts 30 and 21 cause, using an effective
    ''' marginal rate. The concept's taxable part is spread over a year and turned into a 30-day
    ''' share, and that share is added to a 30-day salary base. The rate of the tax increase on that
    ''' share is then applied to the whole taxable part. The result goes to 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mI30 As Double
        Dim mI21 As Double
        Dim mBaseGravada As Double
        Dim mDiasEstimados As Integer
        Dim mI30DiasMensuales As Double
        Dim mIsptNormal As New CLS_IMPUESTOS
        Dim mIsptGravado As New CLS_IMPUESTOS
        Dim mIsptComplementario As New CLS_IMPUESTOS
        Dim mIsptComplementarioMensual As Double
        Dim mFactorComplementario As Double
        Dim mIsptBase As Double
        Dim mRetornoBase As Double
        Dim m30Base As Double
        Dim m21Base As Double

        Try

            'De Momento sacamos todo al FINIQUITO, si no jala como debe de ser, lo acotamos al 30

            mCONCEPTOS_ = mCONCEPTOS

            ' A fixed 30-day month is used for the salary base and for the share of the annual
            ' amount.
            mDiasEstimados = 30

            mBaseGravada = mTRABAJADOR.SueldoDiario * mDiasEstimados

            ' Tax on salary alone. The result is read back through ISPT and is the reference for
            ' the extra tax of both concepts; each calculation uses its own CLS_IMPUESTOS
            ' instance.
            mIsptNormal.CalculoReglamento113_(mBaseGravada)


            'aqui viene la nueva metodologia, sacamos la diferencia con el laboral de acuerdo al factor
            'de lo gravado acumulado en el movimiento. al resultante se le aplica el factor del ejercicio
            'para sacar la totalidad.

            If mCONCEPTOS_.Item("30").Reglamento = 86 Then

                ' A captured 51B takes its Cap1 directly. Otherwise a captured 51D supplies its
                ' Cap1 only when Cap3 is 1; for any other Cap3, mI30 stays at 0.
                If mCONCEPTOS_.Item("51B").Capturado Then
                    mI30 = mCONCEPTOS_.Item("51B").Cap1
                ElseIf mCONCEPTOS_.Item("51D").Capturado Then
                    If mCONCEPTOS_.Item("51D").Cap3 = 1 Then
                        mI30 = mCONCEPTOS_.Item("51D").Cap1
                    End If
                Else


                    'YA DIMOS LAS PERCEPCIONES, NOMINAS SIGUIENTES, NOMINA ACTUAL.
                    mIsptBase = mCONCEPTOS_.Item("30").Total - mCONCEPTOS_.Item("EX30").Total

                    '365 DIAS AL ANO, ESTIMAMOS DIAS PROYECTADOS SI YA CALCULAMOS LO GRAVADO
                    ' PODEMOS USAR AQUI DIAS NOMINALES 

                    mRetornoBase = (mIsptBase / 365) * mDiasEstimados

                    'AQUI SACAMOS CUANTO SERIA EL BASE PROYECTADO
                    'CALCULO DEL I.S.P.T. MENSUAL DEL CALCULO LABORAL: TABLA MENSUAL DEL I.S.P.T.
                    mI30DiasMensuales = mBaseGravada + mRetornoBase


                    ' Tax on salary plus the 30-day share. Example: a taxable part of 36500 gives
                    ' 36500 / 365 * 30 = 3000 added to the salary base.
                    mIsptGravado.CalculoReglamento113_(mI30DiasMensuales)

                    mIsptComplementarioMensual = mIsptGravado.ISPT - mIsptNormal.ISPT
                    'AQUI TRATAMOS DE SACAR CORRECTAMENTE PROPORCIONADA EL SUELDO

                    If mRetornoBase <> 0 Then
                        ' Effective rate on the extra amount, applied to the full taxable part.
                        ' Example: if the tax rises by 600 on the 3000 share, the factor is 0.2
                        ' and the tax for concept 30 is 36500 * 0.2 = 7300. A zero share gives no
                        ' tax, which avoids dividing by zero.
                        mFactorComplementario = mIsptComplementarioMensual / mRetornoBase
                        mI30 = mIsptBase * mFactorComplementario
                    Else
                        mI30 = 0
                    End If


                End If

            'CALCULO DE ISPT DE I21
            Else
                mI30 = 0
            End If


            ' Concept 21 follows the same steps as concept 30, but has no capture path and uses
            ' its own exempt amount EX21.
            If mCONCEPTOS_.Item("21").Reglamento = 86 Then
                mI21 = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("EX21").Total

                m30Base = (mI21 / 365) * mDiasEstimados

                'AQUI SACAMOS CUANTO SERIA EL BASE PROYECTADO
                'CALCULO DEL I.S.P.T. MENSUAL DEL CALCULO LABORAL: TABLA MENSUAL DEL I.S.P.T.
                m21Base = mBaseGravada + m30Base


                mIsptComplementario.CalculoReglamento113_(m21Base)

                mIsptComplementarioMensual = mIsptComplementario.ISPT - mIsptNormal.ISPT
                'AQUI TRATAMOS DE SACAR CORRECTAMENTE PROPORCIONADA EL SUELDO

                If m30Base <> 0 Then
                    ' The factor is the extra tax per unit of the 30-day share; it scales the full
                    ' taxable part of concept 21.
                    mFactorComplementario = mIsptComplementarioMensual / m30Base
                    mI21 = mI21 * mFactorComplementario
                Else
                    mI21 = 0
                End If

            Else
                mI21 = 0
            End If

            ' 51B is always overwritten with the sum, so a captured 51B ends as Cap1 plus the
            ' concept 21 tax.
            mCONCEPTOS_.Item("51B").Total = mI30 + mI21

            ' In periods flagged IsEspecial but not IsEspecial2, the ordinary tax, credit and
            ' their net are cleared, so only the 51B amount remains.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCONCEPTOS_.Item("51A").Total = 0
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("IMP1").Total = 0
                mCONCEPTOS_.Item("CRED").Total = 0
            End If

            Exit Function


        Catch err As Exception

            MessageBox.Show("CLS_ELLAVO.d__REGLAMENTO_86_ : " & err.Message)

        End Try

    End Function

    ''' <summary>
    ''' Tax for concept 51C at the worker's average salary rate. Any ISPT on a monthly salary base
    ''' is divided by that base to get a rate, and the rate is applied to PGR3. A capture replaces
    ''' the calculation.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Dim mIsptNormal As New CLS_IMPUESTOS

        Dim mBaseGravada As Double
        Dim mDiasMes As Integer
        Dim mImpuestoPorDia As Double = 0
        Dim mBaseCalculo As Double
        Dim mResult As Double

        Dim mCONCEPTO51CTup As CLS_CONCEPTO

        Try

            mCONCEPTO51CTup = mCONCEPTOS("51C")

            ' If 51C is flagged as captured but all three Caps are 0, the Total is forced to 0
            ' instead of being computed.
            If mCONCEPTO51CTup.Capturado Then

                If mCONCEPTO51CTup.Cap1 <> 0 Then
                    mCONCEPTO51CTup.Total = mCONCEPTO51CTup.Cap1
                ElseIf mCONCEPTO51CTup.Cap2 <> 0 Then
                    mCONCEPTO51CTup.Total = mCONCEPTO51CTup.Cap2
                ElseIf mCONCEPTO51CTup.Cap3 <> 0 Then
                    mCONCEPTO51CTup.Total = mCONCEPTO51CTup.Cap3

                Else


                    mCONCEPTO51CTup.Total = 0


                End If


            Else



                ' Month length comes from the period's start date, so February gives 28 or 29 and
                ' other months give 30 or 31.
                mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mBaseGravada = mTRABAJADOR.SueldoDiario * mDiasMes

                mIsptNormal.CalculoReglamento113_(mBaseGravada)

                ' Tax per unit of salary, that is, an average rate, despite the variable's name.
                mImpuestoPorDia = mIsptNormal.ISPT / mBaseGravada

                mBaseCalculo = mCONCEPTOS.Item("PGR3").Total

                ' Example: a daily salary of 100 over 28 days gives a base of 2800. An ISPT of 280
                ' gives a rate of 0.1, so a PGR3 of 5000 yields 500.
                mResult = mBaseCalculo * mImpuestoPorDia

                mCONCEPTO51CTup.Total = mResult


            End If

        Catch err As Exception

            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & err.Message)

        End Try

    End Function

    ''' <summary>
    ''' Posts the annual ISPT adjustment only when 51D is captured; otherwise its Total is left
    ''' untouched.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTO51D As CLS_CONCEPTO

            mCONCEPTO51D = mCONCEPTOS.Item("51D")

            If mCONCEPTO51D.Capturado Then

                ' With Cap3 at 0 the captured Cap1 is posted as the Total. With any other Cap3 the
                ' Total is 0.01. When Cap3 is 1, d_51x_REGLAMENTO_86_ reads this same Cap1 into
                ' 51B instead.
                If mCONCEPTO51D.Cap3 = 0 Then
                    mCONCEPTO51D.Total = mCONCEPTO51D.Cap1
                Else
                    mCONCEPTO51D.Total = 0.01
                End If

            End If

        Catch err As Exception

            MessageBox.Show("d_51D_AjusteAnualIspt : " & err.Message)


        End Try

    End Function

    ''' <summary>
    ''' Lets a captured 51B replace the current Total. The first nonzero of Cap1, Cap2 and Cap3
    ''' wins, with no check of the captured flag. If all three are zero, the Total is left as it
    ''' was, for example as computed by d_51x_REGLAMENTO_86_ if that ran first.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try

            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("51B").Cap1 <> 0 Then
                mCONCEPTOS_.Item("51B").Total = mCONCEPTOS_.Item("51B").Cap1
            ElseIf mCONCEPTOS_.Item("51B").Cap2 <> 0 Then
                mCONCEPTOS_.Item("51B").Total = mCONCEPTOS_.Item("51B").Cap2
            ElseIf mCONCEPTOS_.Item("51B").Cap3 <> 0 Then
                mCONCEPTOS_.Item("51B").Total = mCONCEPTOS_.Item("51B").Cap3
            End If


        Catch ex As Exception

            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)

        End Try


    End Function

#End Region

#End Region

#Region "CREDITO"

    ''' <summary>
    ''' Computes the 51C credit deduction, either from a captured amount or by drawing down a 51C
    ''' balance from the saldos collection. When the collection is Nothing and nothing is captured,
    ''' 51C is left unchanged.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Dim mNeto As Double
        Dim mSaldo As CLS_SALDOS
        Dim mCONCEPTO As CLS_CONCEPTO


        Try

            'SE CAPTURA EL MONTO A COMPENSAR
            If mCONCEPTOS("51C").Capturado Then
                'PARA NO PROVOCARTE ERRORES
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    ' Only Cap1 is considered here; Cap2 and Cap3 are ignored even when 51C is
                    ' captured.
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If

            Else 'CASO CONTRATO ANTIGUO, CREDITO AL SALARIO EN SALDOS


                'La Variable de Saldos se envia desde el Saldometro, Si No, No Calculamos
                If mSALDOS IsNot Nothing Then

                    For Each mSaldo In mSALDOS

                        If mSaldo.ClaveConcepto = "51C" Then

                            'Calculamos Neto Mensual
                            mNeto = mSaldo.Saldo - mSaldo.Descuento

                            ' Each 51C balance adds its instalment while the balance covers it,
                            ' otherwise it adds whatever is left, and the concept's Saldo is set
                            ' to what remains. Example: balance 500 and instalment 200 add 200 and
                            ' leave 300. Balance 150 and instalment 200 add 150 and leave 0.
                            ' Several 51C entries add up in Total, but Saldo keeps only the last
                            ' one's remainder.
                            mCONCEPTO = mCONCEPTOS("51C")
                            'Si Neto es Positivo, Descontamos Descuento Actual
                            mCONCEPTO.Total = mCONCEPTO.Total + IIf(mNeto > 0, mSaldo.Descuento, mSaldo.Saldo)
                            'Si Neto es Negativo, descontamos Saldo Actual (Un Poco arriba)
                            'Actualizamos Saldo
                            mCONCEPTOS.Item("51C").Saldo = IIf(mNeto > 0, mNeto, 0)
                        End If

                    Next

                End If
            End If

        Catch ex As Exception

            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Applies a captured employment-subsidy complement to 51E. The first nonzero of Cap1, Cap2 and
    ''' Cap3 wins. With no capture the Total is left as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try

            mCONCEPTOS_ = mCONCEPTOS

            'ASIGNAMOS VALOR CAPTURADO SI EXISTIERA, EN LA CLAVE  DE PERCEPCIONES
            If mCONCEPTOS_.Item("51E").Cap1 <> 0 Then
                mCONCEPTOS_.Item("51E").Total = mCONCEPTOS_.Item("51E").Cap1
            ElseIf mCONCEPTOS_.Item("51E").Cap2 <> 0 Then
                mCONCEPTOS_.Item("51E").Total = mCONCEPTOS_.Item("51E").Cap2
            ElseIf mCONCEPTOS_.Item("51E").Cap3 <> 0 Then
                mCONCEPTOS_.Item("51E").Total = mCONCEPTOS_.Item("51E").Cap3
            End If


        Catch ex As Exception

            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)

        End Try


    End Function




End Class
