' Calculates individual payroll concepts for one worker and one period. Each function reads and
' writes entries of a concept collection keyed by a code such as "45A", "50" or "51", setting
' Total and, for some concepts, Exento and Gravado. p_50 and p_56B add their totals into "PGR1".
' The ISR functions read PGR1 as part of the taxable base, so those amounts are counted only when
' the functions run before the ISR step. The ISR functions combine current-period totals with
' month-to-date accumulations from mANUALES, and they look up bracket tables through
' CLS_TABLAS_IMPUESTOS. Every function catches its own exceptions and shows a message box instead
' of rethrowing, so a failure can leave concepts partly updated while the caller carries on.
Imports LORVAVEX.ESPIRIT.CALCULO.DAO.TABULADORES
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.DB
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_LANRANIA_512 'NOMINA QUINCENAL GRAVADO
    Implements I_FORMULARIO


#Region " Reglamento isr (percepciones ) 851A , 51A"


    ''' CALCULO CONCEPTO p_45A_ComplementoVales 
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception is shown in a message box and swallowed. If it happens after the reset
        ' below, 45A stays at zero.
        Try
            With mCONCEPTOS
                'DEFAULT
                .Item("45A").Total = 0.00

                With mTRABAJADOR
                    ' Runs before any worker field below (company, branch, category, daily wage)
                    ' is read.
                    Call .LoadKardexBasico() 'SINCRONIZAR EL KARDEX A LA FECHA DE CALCULO

                    Dim mDIAS, mANUALMES, mDIASMENSUAL As Double

                    ' Calendar days in the month of the period's start date. This is the divisor
                    ' for non-'C' categories. For example, a period starting in February 2024
                    ' gives 29.
                    Dim mDiasDelMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    'DIAS ORDINARIOS
                    mDIAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                    ' Ordinary days are DVIG + DVAC + SEPD + DPEND minus absences (DAUS) plus
                    ' DIASO. For example, 15 + 0 + 0 + 0 − 2 + 0 gives 13 days.
                    mDIAS -= mCONCEPTOS.Item("DAUS").Total
                    mDIAS += mCONCEPTOS.Item("DIASO").Total


                    '******** MANUALES ACUMULADOS MES ********
                    mANUALMES = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                    mANUALMES -= mANUALES("DAUS").AcumuladoMensual
                    mANUALMES += mANUALES("DIASO").AcumuladoMensual

                    ''****** DIAS ORDINARIOS + MANUALES ACUMULADOS MES ******
                    mDIASMENSUAL = mDIAS + mANUALMES

                    ' IIf evaluates both table values and returns Object, which is converted to
                    ' Double. The UMA value is chosen only when AplicaUma is exactly "SI": the
                    ' comparison is case-sensitive and the value is not trimmed.
                    Dim mSALARIOMINIMOMENSUAL As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim refSALARIOMINIMOMENSUAL As Double = mSALARIOMINIMOMENSUAL * mDIAS


                    '****************************************************************
                    'VALIDA QUE SI TRAE CAPTURA, NO BUSQUE LA TABLA

                    If mCONCEPTOS.Item("45A").Capturado Then

                        ' Captured path: Cap1 is treated as a monthly amount and prorated to
                        ' mDIAS. Category "C" divides by a fixed 30, other categories divide by
                        ' the real month length. For example, Cap1 = 600 with 15 days under "C"
                        ' gives 300. The same Cap1 with 7 days in a 31-day month gives about
                        ' 135.48. Companies not listed in any block keep the zero default.
                        If (.ClaveCompania.Trim() = "001") Or (.ClaveCompania.Trim() = "004") Then
                            If (.CategoriaFactor.Trim() = "C") Then 'QUINCENA
                                mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * mDIAS
                            Else 'SEMANA
                                mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / mDiasDelMes) * mDIAS
                            End If

                        End If

                        ' VB "And" does not short-circuit, so ClaveSucursal.Trim() runs for every
                        ' worker, whatever the company. The same holds for the "Or" tests.
                        If (.ClaveCompania.Trim() = "005" And .ClaveSucursal.Trim() = "005") Then
                            If (.CategoriaFactor.Trim() = "C") Then 'QUINCENA
                                mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * mDIAS
                            Else 'SEMANA
                                mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / mDiasDelMes) * mDIAS
                            End If

                        End If

                        If (.ClaveCompania.Trim() = "005" And .ClaveSucursal.Trim() = "012") Then
                            If (.CategoriaFactor.Trim() = "C") Then 'QUINCENA
                                mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * mDIAS
                            Else 'SEMANA
                                mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / mDiasDelMes) * mDIAS
                            End If

                        End If

                        If (.ClaveCompania.Trim() = "002") Or (.ClaveCompania.Trim() = "003") Then
                            If (.CategoriaFactor.Trim() = "C") Then 'QUINCENA
                                mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * mDIAS
                            Else 'semana
                                mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / mDiasDelMes) * mDIAS
                            End If

                        End If

                        ' Company 006 prorates a capture only for category "S". Under any other
                        ' category its captured 45A stays at zero.
                        If (.ClaveCompania.Trim() = "006") Then
                            If (.CategoriaFactor.Trim() = "S") Then 'SEMANA
                                mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / mDiasDelMes) * mDIAS
                            End If

                        End If
                    Else

                        ' Uncaptured path: only company 006 with category "C" gets a computed
                        ' amount, and every other worker keeps zero.
                        If (.ClaveCompania.Trim() = "006") Then
                            If (.CategoriaFactor.Trim() = "C") Then 'quincena
                                mSALARIOMINIMOMENSUAL = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                refSALARIOMINIMOMENSUAL = mSALARIOMINIMOMENSUAL * mDIAS
                                ' Math.Round with no mode uses banker's rounding to whole units,
                                ' so a cap of 1500.5 becomes 1500 and 1501.5 becomes 1502.
                                refSALARIOMINIMOMENSUAL = Math.Round(refSALARIOMINIMOMENSUAL, 0)

                                ' The amount is 10% of the daily wage per day, capped at the
                                ' rounded reference. For example, a daily wage of 500 over 15 days
                                ' gives 750, which stays under a cap of 1500 (daily reference
                                ' 100). A daily wage of 1200 gives 1800, which is cut to 1500.
                                mCONCEPTOS.Item("45A").Total = (.SueldoDiario * 0.1) * mDIAS
                                If (mCONCEPTOS.Item("45A").Total > refSALARIOMINIMOMENSUAL) Then mCONCEPTOS.Item("45A").Total = refSALARIOMINIMOMENSUAL

                            End If

                        End If
                    End If

                    ' All paths treat 45A as fully taxable: Exento is forced to zero, so Gravado
                    ' equals Total.
                    mCONCEPTOS.Item("45A").Exento = 0
                    mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento

                End With
            End With

        Catch ex As Exception
            ' The message prefix names the function, because all concept functions report errors
            ' the same way.
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    'CALCULO CONCEPTO  210 p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' With parameter 0, concept 46 is left exactly as captured: Total, Exento and
                    ' Gravado are not touched.
                    If gPARAMS02.Subsidio_Incap = 0 Then
                        'el concepto 46 se deja capturado 

                    Else

                        ' The first non-zero capture wins. Cap1 is days paid at 40% of the daily
                        ' wage, Cap2 is days at the full daily wage, and Cap3 is a direct amount.
                        ' For example, a daily wage of 400 with Cap1 = 3 gives 480. If all three
                        ' are zero, Total keeps its previous value.
                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            mCONCEPTOS.Item("46").Total = (.SueldoDiario * 0.4) * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = (.SueldoDiario) * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If

                        '0=  subsidio Aplica como concepto de pago. NO indicar gravable o exento
                        '1 = subsidio parte de los ingresos GRAVADOs
                        '2 = subsidio parte de los ingresos EXENTO

                        If gPARAMS02.Subsidio_Incap = 1 Then 'Como GRAVABLE
                            ' Only parameter values 1 and 2 set the split. Any other non-zero
                            ' value computes Total but leaves Exento and Gravado unchanged.
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total
                        End If

                        If gPARAMS02.Subsidio_Incap = 2 Then 'Como EXENTO
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    'CALCULO DEL CONCEPTO 50 p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The first non-zero capture among Cap1, Cap2 and Cap3 becomes Total. With no capture,
            ' Total keeps whatever value it already had.
            With mCONCEPTOS
                '*************************************************
                '* Valida si el concepto trae capturado un Cap
                '*************************************************
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' Adds this adjustment to the taxable base PGR1 that d_51_ISPT_ and
                ' d_51_ISPT_Proyecta read. Because it uses +=, calling this twice for the same
                ' worker counts the amount twice.
                .Item("PGR1").Total += .Item("50").Total
                ''********************************************************************************

                .Item("50").Exento = 0
                ' Exento is always zero, so the whole adjustment is taxable.
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    'INFONAVIT PAGO INTEGRO 
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '*************************************************
                '* Valida si el concepto trae capturado un Cap
                '*************************************************
                If .Item("56B").Cap1 <> 0 Then
                    ' The same capture priority as concept 50: the first non-zero of Cap1, Cap2
                    ' and Cap3 sets Total.
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                ' Added to PGR1, so the reimbursement enters the ISR base when this runs before
                ' the ISR functions. It is fully taxable, with Exento set to zero.
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    'CALCULO DEL CONCEPTO 890Z p_890z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                ' Only a capture sets 890Z, from Cap1. Otherwise Total is untouched. Exento,
                ' Gravado and PGR1 are not changed here.
                If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    'CALCULO DEL CONCEPTO 590Z d_590Z_ajuste(mtrabajador, mperiodo, mconceptos)
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                ' Mirrors p_890Z_AJUSTE_ for deduction 590Z: Cap1 is copied only when captured,
                ' and nothing else is updated.
                If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function


#End Region


    ''' <summary>
    ''' Computes the ISR on PTU (08A) and on concepts 31 and 31A into 51B, using an average marginal
    ''' rate. Each income is converted to a monthly share and added to the monthly wage. The tax on
    ''' that total, minus the tax on the wage alone, gives the rate applied to the full income.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSUELDOMENSUAL, mINGRESO, ISRINGRESO, mINGRESOPROYECCION, mTASAISR, mPTU, mISPT86, mISPTINGRESOYPTU86 As Double
        Dim mDiasDelMes As Integer
        Dim pIMPUESTOS86, pIMPUESTOSYParte, pIMPUESTOSProyec As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                'SUELDO MENSUAL
                mDiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The monthly wage always uses 30 days, whatever the real month length.
                mSUELDOMENSUAL = mTRABAJADOR.SueldoDiario * 30

                ' Both accumulators start at zero. pIMPUESTOS86 keeps the tax on the wage alone as
                ' the baseline that each projection subtracts.
                mISPT86 = 0.0
                mISPTINGRESOYPTU86 = 0.0

                '*******************************************************
                '* CALCULA IMPUESTOS CON ART 113 SIN SUBSIDIO AL EMPLEO
                '*******************************************************
                Call pIMPUESTOS86.CalculoReglamento113SinSubsEmp_(mSUELDOMENSUAL)


                '-----------------------------------------------
                If .Item("51B").Capturado Then
                    ' A captured 51B takes Cap1 and skips every regulation calculation.
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    '*************************************************************
                    ' calcula ISR de PTU a pagar con Reglamento 86 (95  al 2013)
                    '*************************************************************
                    If .Item("08A").Reglamento = 86 Then
                        ' Worked example: PTU 3650 gives a monthly share of 3650 / 365 × 30.4 =
                        ' 304. If the projected tax exceeds the baseline by 30.4, the rate is 0.1
                        ' and the PTU tax is 3650 × 0.1 = 365.
                        mPTU = .Item("08A").Total
                        mINGRESO = (mPTU / 365) * 30.4
                        mINGRESOPROYECCION = mSUELDOMENSUAL + mINGRESO
                        ' pIMPUESTOSProyec is reused by all three blocks. Each call overwrites its
                        ' ISPT, so each difference reflects only that block's projection.
                        Call pIMPUESTOSProyec.CalculoReglamento113SinSubsEmp_(mINGRESOPROYECCION)
                        ISRINGRESO = pIMPUESTOSProyec.ISPT - pIMPUESTOS86.ISPT
                        ' A zero monthly share would make the rate divide by zero, so that income
                        ' contributes no tax instead.
                        If mINGRESO <> 0 Then
                            mTASAISR = ISRINGRESO / mINGRESO
                            mISPTINGRESOYPTU86 = mPTU * mTASAISR
                        Else
                            mISPTINGRESOYPTU86 = 0.0
                        End If
                    Else
                        mISPTINGRESOYPTU86 = 0.0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' Only the non-exempt part of 31 (its total minus EX31) is projected and
                        ' taxed.
                        mINGRESO = .Item("31").Total - .Item("EX31").Total
                        mINGRESO = (mINGRESO / 365) * 30.4
                        mINGRESOPROYECCION = mSUELDOMENSUAL + mINGRESO
                        Call pIMPUESTOSProyec.CalculoReglamento113SinSubsEmp_(mINGRESOPROYECCION)
                        ISRINGRESO = pIMPUESTOSProyec.ISPT - pIMPUESTOS86.ISPT
                        If mINGRESO <> 0 Then
                            mTASAISR = ISRINGRESO / mINGRESO
                            ' Accumulates, so the tax from 31 and 31A adds together in mISPT86
                            ' before the PTU tax is added at the end.
                            mISPT86 += (.Item("31").Total - .Item("EX31").Total) * mTASAISR
                        Else
                            mISPT86 += 0
                        End If
                    Else
                        mISPT86 += 0.0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        ' 31A is projected and taxed on its whole total, with no exempt part
                        ' subtracted.
                        mINGRESO = .Item("31A").Total
                        mINGRESO = (mINGRESO / 365) * 30.4
                        mINGRESOPROYECCION = mSUELDOMENSUAL + mINGRESO
                        Call pIMPUESTOSProyec.CalculoReglamento113SinSubsEmp_(mINGRESOPROYECCION)
                        ISRINGRESO = pIMPUESTOSProyec.ISPT - pIMPUESTOS86.ISPT
                        If mINGRESO <> 0 Then
                            mTASAISR = ISRINGRESO / mINGRESO
                            mISPT86 += (.Item("31A").Total) * mTASAISR
                        Else
                            mISPT86 += 0.0
                        End If
                    Else
                        mISPT86 += 0.0
                    End If


                    '************************************
                    .Item("51B").Total = mISPT86 + mISPTINGRESOYPTU86

                    ' A negative result, possible when a projection falls in a lower bracket
                    ' effect, is clamped to zero so 51B never becomes a refund.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)

        End Try

    End Function

#Region " Reglamento isr (percepciones ) 851, 51 "

    'CALCULO CONCEPTO d_51_ISPT 
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The whole calculation is delegated to a shared routine with the same three
            ' arguments.
            Call MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''CALCULO CONCEPTO d_51_ISPT NOMINA QUINCENAL O SEMANAL SEGUN REGLAMENTO 
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Month-based ISR. Mid-month periods project the income to a full month, compute the tax
        ' and credit, and scale them back to the period's days. Month-end periods use the real
        ' month-to-date income and subtract amounts already withheld. Results go to IMP1, CRED, 51
        ' and 51A.
        Dim mLimiteInferior, mCuotaFija, mPorcentaje, mEXCEDENTE, mMontoISPT, mICF, mISR As Double
        Dim mDIAS, mANUALMES, mDIASMENSUAL As Double
        Dim refMESPYTD1 As Double
        Dim rTRAB As CLS_TRABAJADORc = Nothing
        Dim rPERIODO As CLS_PERIODO
        Dim rCONCEPTOS, rANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            rTRAB = mTRABAJADOR
            rCONCEPTOS = mCONCEPTOS
            rPERIODO = mPERIODO
            rANUALES = mANUALES

            '************************************************************************

            Dim mDIASPROYECTAR As Double = gPARAMS02.DiasProyecta 'ENE 2024



            '****************************************************************************************************
            'SE CALCULA EL IMPUESTO DESPUES PARA DESPUES HACER EL AJUSTE DE PAGO DEL SUBSIDIO EN FORMA MENSUAL
            '****************************************************************************************************


            'DIAS ORDINARIOS
            mDIAS = rCONCEPTOS.Item("DVIG").Total + rCONCEPTOS.Item("SEPD").Total + rCONCEPTOS.Item("DPEND").Total + rCONCEPTOS.Item("DVAC").Total + rCONCEPTOS.Item("DIASC").Total

            ' Period days are DVIG + SEPD + DPEND + DVAC + DIASC minus DAUS. This differs from
            ' 45A, which adds DIASO instead of DIASC.
            mDIAS -= rCONCEPTOS.Item("DAUS").Total


            '******** MANUALES ACUMULADOS MES ********
            mANUALMES = rANUALES("DVIG").AcumuladoMensual + rANUALES("SEPD").AcumuladoMensual + rANUALES("DPEND").AcumuladoMensual + rANUALES("DVAC").AcumuladoMensual + rANUALES("DIASC").AcumuladoMensual

            mANUALMES -= rANUALES("DAUS").AcumuladoMensual

            '****** DIAS ORDINARIOS + MANUALES ACUMULADOS MES ******
            mDIASMENSUAL = mDIAS + mANUALMES

            ' Tax is computed only when PGR1 plus PSGR is positive. Otherwise IMP1, SUBS and CRED
            ' are set to zero.
            If rCONCEPTOS.Item("PGR1").Total + rCONCEPTOS.Item("PSGR").Total > 0 Then

                '**********************************************************
                If rPERIODO.IsMesFin Then 'NOMINA mes fin
                    ' At month end, the base is the real monthly income: accumulated plus current
                    ' PGR1 and PSGR. Mid-month, it is projected as (accumulated + current) / mDIAS
                    ' × DiasProyecta. For example, 7500 earned in 15 days with 30.4 projection
                    ' days gives 15200. IIf evaluates both branches, but dividing doubles by a
                    ' zero mDIAS gives Infinity or NaN rather than an error, and the 0 branch is
                    ' taken.
                    refMESPYTD1 = IIf(mDIAS > 0, (rANUALES("PGR1").AcumuladoMensual + rCONCEPTOS.Item("PGR1").Total) + rANUALES("PSGR").AcumuladoMensual + rCONCEPTOS.Item("PSGR").Total, 0)
                Else

                    refMESPYTD1 = IIf(mDIAS > 0, ((rANUALES("PGR1").AcumuladoMensual + rCONCEPTOS.Item("PGR1").Total) + rANUALES("PSGR").AcumuladoMensual + rCONCEPTOS.Item("PSGR").Total) / mDIAS * mDIASPROYECTAR, 0)
                End If


                '**********************************************************

                'VALIDA QUE SI TRAE CAPTURA, NO BUSQUE LA TABLA

                If Not rCONCEPTOS.Item("PGR1").Cap1 = 0 Then
                    ' A captured PGR1 replaces both the concept total and the tax base, so no
                    ' projection is applied.
                    rCONCEPTOS.Item("PGR1").Total = rCONCEPTOS.Item("PGR1").Cap1
                    refMESPYTD1 = rCONCEPTOS.Item("PGR1").Total
                ElseIf Not rCONCEPTOS.Item("PGR1").Cap2 = 0 Then
                    rCONCEPTOS.Item("PGR1").Total = rCONCEPTOS.Item("PGR1").Cap2
                    refMESPYTD1 = rCONCEPTOS.Item("PGR1").Total
                ElseIf Not rCONCEPTOS.Item("PGR1").Cap3 = 0 Then
                    rCONCEPTOS.Item("PGR1").Total = rCONCEPTOS.Item("PGR1").Cap3
                    refMESPYTD1 = rCONCEPTOS.Item("PGR1").Total
                End If

                '****************************************
                'OBTIENE TABULADOR DE IMPUESTOS
                Dim tISPT_MENSUAL As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(refMESPYTD1)
                ' All tables are looked up by the same monthly base. The 113 table gives the tax
                ' bracket, and the 115 table's CuotaFija is used as the credit below.
                Dim tSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(refMESPYTD1)
                Dim tISPT_CreditoAlSalario As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(refMESPYTD1)

                '****************************************
                'CALCULA IMPUESTO MENSUAL
                mLimiteInferior = tISPT_MENSUAL.LimiteInferior
                mCuotaFija = tISPT_MENSUAL.CuotaFija

                ' Excedente holds a percentage. For example, base 15200, lower limit 10000, rate
                ' 20 and fixed fee 800 give 5200 × 0.2 + 800 = 1840.
                mPorcentaje = (tISPT_MENSUAL.Excedente / 100)
                mEXCEDENTE = (refMESPYTD1 - mLimiteInferior) * mPorcentaje
                mMontoISPT = mEXCEDENTE + mCuotaFija
                '****************************************
                '--------------------------------------------
                'AJUSTE MENSUAL DEL CREDITO AL SALARIO 
                'el ISPT de nominas anteriores (MENSUAL)
                If rPERIODO.IsMesFin Then
                    ' Month end subtracts the tax already withheld this month. Mid-month scales
                    ' the projected monthly tax back to the period: 1840 / 30.4 × 15 ≈ 907.89.
                    mMontoISPT -= rANUALES("IMP1").AcumuladoMensual
                Else
                    mMontoISPT = mMontoISPT / mDIASPROYECTAR * mDIAS 'ENE2024
                End If
                rCONCEPTOS.Item("IMP1").Total = mMontoISPT

                ' A captured IMP1 replaces the computed tax but does not change the credit
                ' calculation.
                If rCONCEPTOS.Item("IMP1").Capturado Then rCONCEPTOS.Item("IMP1").Total = rCONCEPTOS.Item("IMP1").Cap1
                '-----------------------------------------
                '****************************************
                'SE VA A PAGAR ISR ?
                'si pagar es positivo se va a pagar
                rCONCEPTOS.Item("SUBS").Total = 0
                'calcula el credito al salario
                mICF = tISPT_CreditoAlSalario.CuotaFija
                'el ISPT de nominas anteriores (MENSUAL)
                If rPERIODO.IsMesFin Then
                    ' Month end subtracts the credit already given this month, then prorates by
                    ' mDIAS over rPERIODO.Dias. Mid-month prorates by the projection days, the
                    ' same way as the tax.
                    mICF -= rANUALES("CRED").AcumuladoMensual
                    mICF = mICF / rPERIODO.Dias * mDIAS 'mPeriodo.Dias definido cuantos días componen el mes calendario
                Else
                    mICF = mICF / mDIASPROYECTAR * mDIAS
                End If
                rCONCEPTOS.Item("CRED").Total = mICF

                If rCONCEPTOS.Item("CRED").Capturado Then rCONCEPTOS.Item("CRED").Total = rCONCEPTOS.Item("CRED").Cap1

            Else
                rCONCEPTOS.Item("IMP1").Total = 0
                rCONCEPTOS.Item("SUBS").Total = 0
                rCONCEPTOS.Item("CRED").Total = 0
            End If
            ' A positive net goes to 51 as tax to withhold. A negative net goes to 51A, stored as
            ' a negative amount. At exactly zero, neither 51 nor 51A is written, so earlier values
            ' remain.
            mISR = rCONCEPTOS.Item("IMP1").Total - rCONCEPTOS.Item("CRED").Total

            If mISR > 0 Then
                rCONCEPTOS.Item("51").Total = mISR
                rCONCEPTOS.Item("51A").Total = 0
            ElseIf mISR < 0 Then
                rCONCEPTOS.Item("51").Total = 0
                rCONCEPTOS.Item("51A").Total = mISR
            End If

            ''****************************************
            ''****************************************
            'AJUSTE DE SUBSIDIO CON PAGOS SEGUN FINIQUITO DEL MES
            If rPERIODO.IsMesFin And rCONCEPTOS.Item("PERC").Total > 0 Then
                ' Only for month-end payrolls with positive perceptions. The month's ordinary days
                ' are the current plus accumulated DVIG, SEPD, DPEND and DVAC, minus absences and
                ' incapacity days.
                Dim mDiasDelMes As Integer = Date.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
                Dim mDIAORDMES As Double = 0
                mDIAORDMES += rCONCEPTOS.Item("DVIG").Total + rCONCEPTOS.Item("SEPD").Total + rCONCEPTOS.Item("DPEND").Total + rCONCEPTOS.Item("DVAC").Total

                ' The incapacity days are taken as an absolute value, so they reduce the day count
                ' whatever sign they are stored with.
                mDIAORDMES -= (rCONCEPTOS.Item("DAUS").Total + IIf(rCONCEPTOS.Item("DINCAP").Total < 0, rCONCEPTOS.Item("DINCAP").Total * -1, rCONCEPTOS.Item("DINCAP").Total))

                mDIAORDMES += rANUALES.Item("DVIG").AcumuladoMensual + rANUALES.Item("SEPD").AcumuladoMensual + rANUALES.Item("DPEND").AcumuladoMensual + rANUALES.Item("DVAC").AcumuladoMensual

                mDIAORDMES -= rANUALES.Item("DAUS").AcumuladoMensual + IIf(rANUALES.Item("DINCAP").AcumuladoMensual < 0, rANUALES.Item("DINCAP").AcumuladoMensual * -1, rANUALES.Item("DINCAP").AcumuladoMensual)

                '********************************************************************************************************
                If rTRAB.Aplica_Dev_ISR = True And rCONCEPTOS.Item("IMP1").Total < 0 Then

                    'el ISPT de nominas anteriores (MENSUAL)
                    rCONCEPTOS.Item("800").Total = rCONCEPTOS.Item("IMP1").Total * -1
                    ' For workers flagged for ISR refund with a negative IMP1: 800 gets IMP1 as a
                    ' positive amount, and 51A becomes the credit prorated to ordinary days in the
                    ' calendar month, negated. For example, CRED 300, a 30-day month and 20 days
                    ' give −200.
                    rCONCEPTOS.Item("51").Total = 0
                    rCONCEPTOS.Item("51A").Total = rCONCEPTOS.Item("CRED").Total / mDiasDelMes * mDIAORDMES * -1

                    If Not rCONCEPTOS.Item("PERC").Total > 0 Then
                        rCONCEPTOS.Item("IMP1").Total = 0
                        rCONCEPTOS.Item("CRED").Total = 0
                        rCONCEPTOS.Item("800").Total = 0
                    End If

                ElseIf rTRAB.Aplica_Dev_ISR = False And rCONCEPTOS.Item("IMP1").Total < 0 Then
                    ' Workers not flagged for refund get no negative tax: IMP1, CRED, 51 and 51A
                    ' are all zeroed.
                    rCONCEPTOS.Item("IMP1").Total = 0
                    rCONCEPTOS.Item("CRED").Total = 0
                    rCONCEPTOS.Item("51").Total = 0
                    rCONCEPTOS.Item("51A").Total = 0
                End If

            End If

            ''****************************************
            ''****************************************

            'VALIDA QUE SI TRAE CAPTURA ISR A PAGAR
            If rCONCEPTOS.Item("51").Capturado Then
                ' Captures apply last, so they override every calculation above.
                rCONCEPTOS.Item("51").Total = rCONCEPTOS.Item("51").Cap1
                rCONCEPTOS.Item("51A").Total = 0
            End If

            'VALIDA QUE SI TRAE CAPTURA ISR A DEVOLVER
            If rCONCEPTOS.Item("51A").Capturado Then
                ' Runs after the 51 check, so if both 51 and 51A are captured, the 51A capture is
                ' the one kept.
                rCONCEPTOS.Item("51").Total = 0
                rCONCEPTOS.Item("51A").Total = rCONCEPTOS.Item("51A").Cap1
            End If

        Catch ex As Exception
            ' rTRAB is assigned first inside the Try, so the message can include the worker key.
            MessageBox.Show("d_51_ISR_ (" & rTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'NOMINA CATORCENAL PARA PROYECTAR EL SALARIO NETO Y DETERMINAR EL ISR 
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Spreads the month's tax over the periods left in the month. The income is projected as
        ' current PGR1 times the remaining periods plus what was already accumulated. The tax and
        ' credit net of amounts already withheld are divided by the remaining count.
        Dim rTRAB As CLS_TRABAJADORc = Nothing
        Try
            rTRAB = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim rANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim pLimiteInferior, pCuotaFija, pPorcentaje, pExcedente, pPagarISR, prefMesPyTD1,
                mISR, mICF As Double

            Dim tariscnom As CLS_TABLAS_IMPUESTOS
            Dim tariscsub As CLS_TABLAS_IMPUESTOS
            Dim tariscfis As CLS_TABLAS_IMPUESTOS

            ' Remaining periods include the current one. For example, 4 periods in the month with
            ' the current one second gives 3. The value is kept at 1 or more so the divisions
            ' below never divide by zero.
            Dim miSem As Integer = (rPERIODO.SecuenciasMes - rPERIODO.SecuenciaActual) + 1
            If miSem <= 0 Then miSem = 1

            If rCONCEPTOS.Item("PGR1").Capturado Then
                rCONCEPTOS.Item("PGR1").Total = rCONCEPTOS.Item("PGR1").Cap1
                prefMesPyTD1 = rCONCEPTOS.Item("PGR1").Total
            Else
                ' For example, PGR1 of 5000 with 3 periods remaining and 4000 accumulated gives a
                ' monthly base of 19000.
                prefMesPyTD1 = (rCONCEPTOS.Item("PGR1").Total * miSem) + rANUALES.Item("PGR1").AcumuladoMensual
            End If

            ' The test uses the current PGR1 total, not the projected base, so a zero current
            ' income gives zero tax even with accumulated income.
            If rCONCEPTOS.Item("PGR1").Total > 0 Then

                'obtiene tablas de impuestos
                tariscnom = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(prefMesPyTD1)
                tariscsub = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(prefMesPyTD1)
                tariscfis = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(prefMesPyTD1)

                'calcula el impuesto y lo acumula
                If rCONCEPTOS.Item("IMP1").Capturado Then
                    rCONCEPTOS.Item("IMP1").Total = rCONCEPTOS.Item("IMP1").Cap1
                Else
                    pLimiteInferior = tariscnom.LimiteInferior
                    pCuotaFija = tariscnom.CuotaFija
                    pPorcentaje = (tariscnom.Excedente / 100)
                    pExcedente = (prefMesPyTD1 - pLimiteInferior) * pPorcentaje
                    pPagarISR = pExcedente + pCuotaFija
                    ' The full-month tax minus what was already withheld this month is the amount
                    ' still owed across the remaining periods.
                    rCONCEPTOS.Item("IMP1").Total = pPagarISR - rANUALES("IMP1").AcumuladoMensual
                End If

                If rCONCEPTOS.Item("CRED").Capturado Then
                    rCONCEPTOS.Item("CRED").Total = rCONCEPTOS.Item("CRED").Cap1
                Else
                    mICF = tariscfis.CuotaFija
                    ' The credit is likewise the full-month table amount minus the credit already
                    ' given this month.
                    rCONCEPTOS.Item("CRED").Total = mICF - rANUALES("CRED").AcumuladoMensual
                End If

                ' The division also applies to captured IMP1 and CRED values, so a captured amount
                ' is spread over the remaining periods rather than used as given.
                rCONCEPTOS.Item("IMP1").Total = rCONCEPTOS.Item("IMP1").Total / miSem
                rCONCEPTOS.Item("CRED").Total = rCONCEPTOS.Item("CRED").Total / miSem

            Else
                rCONCEPTOS.Item("IMP1").Total = 0
                rCONCEPTOS.Item("CRED").Total = 0
                rCONCEPTOS.Item("SUBS").Total = 0
            End If

            ' Positive goes to 51, negative to 51A. At exactly zero, neither is written.
            mISR = rCONCEPTOS.Item("IMP1").Total - rCONCEPTOS.Item("CRED").Total
            If mISR > 0 Then
                rCONCEPTOS.Item("51").Total = mISR
                rCONCEPTOS.Item("51A").Total = 0
            ElseIf mISR < 0 Then
                rCONCEPTOS.Item("51").Total = 0
                rCONCEPTOS.Item("51A").Total = mISR
            End If

            If rCONCEPTOS.Item("51").Capturado Then

                ' If 51 is marked captured but all three captures are zero, the computed 51 stays,
                ' yet 51A is still cleared.
                If Not rCONCEPTOS.Item("51").Cap1 = 0 Then
                    rCONCEPTOS.Item("51").Total = rCONCEPTOS.Item("51").Cap1
                ElseIf Not rCONCEPTOS.Item("51").Cap2 = 0 Then
                    rCONCEPTOS.Item("51").Total = rCONCEPTOS.Item("51").Cap2
                ElseIf Not rCONCEPTOS.Item("51").Cap3 = 0 Then
                    rCONCEPTOS.Item("51").Total = rCONCEPTOS.Item("51").Cap3
                End If

                rCONCEPTOS.Item("51A").Total = 0
            End If

            ' Checked after 51, so a 51A capture wins when both are captured.
            If rCONCEPTOS.Item("51A").Capturado Then
                If Not rCONCEPTOS.Item("51A").Cap1 = 0 Then
                    rCONCEPTOS.Item("51A").Total = rCONCEPTOS.Item("51A").Cap1
                ElseIf Not rCONCEPTOS.Item("51A").Cap2 = 0 Then
                    rCONCEPTOS.Item("51A").Total = rCONCEPTOS.Item("51A").Cap2
                ElseIf Not rCONCEPTOS.Item("51A").Cap3 = 0 Then
                    rCONCEPTOS.Item("51A").Total = rCONCEPTOS.Item("51A").Cap3
                End If

                rCONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & rTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'CALCULO CONCEPTO d_51_ISPT  LEE, SUMA, CALCULA, PROYECTA Y AJUSTA
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
        Try
            ' The calculation is delegated to a shared routine, with Operacion passed through
            ' unchanged.
            Call MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

#End Region


End Class '■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■■
