' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' a concept collection keyed by code, such as "45A", "PGR1", "IMP1" or "51". Each method reads
' captured values (Capturado, Cap1 to Cap3), day counts and monthly accumulations from the current
' and annual collections, and writes Total, Exento and Gravado back into the same entries. Any
' exception is shown in a message box and not rethrown. Order of calls matters: p_50 and p_56B add
' their totals into "PGR1", which the withholding methods then read as their taxable base. The 51
' family turns that base into "IMP1", "CRED" and the final "51"/"51A" split, either directly, by
' projecting the month, or by delegating.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports Minetra.Procnasa
Imports LORVAVEX.ZALBENO ' PROYECTO DE ORIGEN PARA ACCEDER A MODULOS GLOBALES
Imports MINETRA.NOMINA
Imports MINETRACore

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_RENBERO_CV : Implements I_FORMULARIO

#Region "DECLARACION DE VARIABLES"

#End Region

        ''' <summary>
        ''' Sets "45A" in one of two ways. When captured, its monthly amount is prorated by the days
        ''' paid in this period. Without a capture, company 006 category C gets ten percent of the
        ''' daily wage per day, capped at the base salary times those days. In every case the whole
        ''' result is reported as taxable.
        ''' </summary>
        Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS

                    ' ************************************
                    .Item("45A").Total = 0
                    ' ************************************

                    mTRABAJADOR.LoadKardexBasico()

                    ' Calendar length of the month in which the period starts, used as the divisor
                    ' for categories other than C. For example, a period starting in February of a
                    ' non-leap year divides by 28.
                    Dim DaysMonth As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    'proyectados
                    ' ************************************
                    Dim mDiasTrabVarios As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    ' Absence days are taken out and DIASO days added back, so mDiasTrabVarios is
                    ' the net count of paid days in this period. For example, DVIG 15 with DAUS 2
                    ' and DIASO 1 gives 14.
                    mDiasTrabVarios -= .Item("DAUS").Total
                    mDiasTrabVarios += .Item("DIASO").Total

                    '' *****************************
                    'complemento periodos anteriores
                    ' *****************************
                    Dim mDiasTrabAnteriores As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                    ' Same net-day rule applied to the month's accumulations from earlier periods,
                    ' read through AcumuladoMensual.
                    mDiasTrabAnteriores -= mANUALES.Item("DAUS").AcumuladoMensual
                    mDiasTrabAnteriores += mANUALES.Item("DIASO").AcumuladoMensual
                    '' *****************************

                    Dim mDiasTotales As Double = mDiasTrabVarios + mDiasTrabAnteriores

                    ' Only the exact text "SI" in AplicaUma selects UMA_Diario; any other value,
                    ' including a different letter case, falls back to SalarioMinimoDf. mSM_X_Dias
                    ' later serves as the ceiling for the uncaptured case.
                    Dim mSalarioBase As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mSM_X_Dias As Double = mSalarioBase * mDiasTrabVarios

                    ' A captured Cap1 is treated as a monthly amount and prorated per day. For
                    ' Cap1 3000 and 15 paid days, category C gives 3000/30*15 = 1500, while
                    ' another category in a 31-day month gives 3000/31*15 ≈ 1451.61. The company
                    ' blocks below are separate If statements, and a worker matching none of them
                    ' keeps the Total of 0 set above.
                    If .Item("45A").Capturado = True Then
                        ' Companies 001 and 004 qualify regardless of branch.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "004" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = CDbl(.Item("45A").Cap1 / 30) * mDiasTrabVarios
                            Else
                                .Item("45A").Total = CDbl(.Item("45A").Cap1 / DaysMonth) * mDiasTrabVarios
                            End If
                        End If

                        ' Company 005 qualifies only for branches 005 and 012, each checked in its
                        ' own block.
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = CDbl(.Item("45A").Cap1 / 30) * mDiasTrabVarios
                            Else
                                .Item("45A").Total = CDbl(.Item("45A").Cap1 / DaysMonth) * mDiasTrabVarios
                            End If
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = CDbl(.Item("45A").Cap1 / 30) * mDiasTrabVarios
                            Else
                                .Item("45A").Total = CDbl(.Item("45A").Cap1 / DaysMonth) * mDiasTrabVarios
                            End If
                        End If

                        ' Companies 002 and 003 qualify regardless of branch.
                        If mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = CDbl(.Item("45A").Cap1 / 30) * mDiasTrabVarios
                            Else
                                .Item("45A").Total = CDbl(.Item("45A").Cap1 / DaysMonth) * mDiasTrabVarios
                            End If
                        End If

                        ' For company 006 only category S gets the calendar-day proration; any
                        ' other category of that company keeps 0 when captured.
                        If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                .Item("45A").Total = CDbl(.Item("45A").Cap1 / DaysMonth) * mDiasTrabVarios
                            End If
                        End If

                    Else

                        '###################################################################################################
                        '*****************************************
                        'MODIFICACION PARA Q LA GARANTIA MODULADA
                        'SALGA EN EL CONCEPTO DE NOMINA DE MOD.67 Y 14
                        'EL DIA 30-01-2018
                        '*****************************************
                        '###################################################################################################

                        If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                            ' Without a capture, only company 006 category C receives an amount;
                            ' every other worker leaves "45A" at 0.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                                mSalarioBase = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mSM_X_Dias = mSalarioBase * mDiasTrabVarios

                                ' Ten percent of the daily wage per paid day, limited by the
                                ' salary base times the same days. With SueldoDiario 400 and 15
                                ' days the result is 40*15 = 600. A base of 200 gives a ceiling of
                                ' 3000, so 600 stays. A base of 30 gives a ceiling of 450, and the
                                ' Total becomes 450.
                                .Item("45A").Total = (mTRABAJADOR.SueldoDiario * 0.1) * mDiasTrabVarios

                                If .Item("45A").Total > mSM_X_Dias Then
                                    .Item("45A").Total = mSM_X_Dias
                                End If

                            End If

                        End If

                    End If

                    '######################################################################################################
                    '******************************************************************************************************
                    '############################################################################################################
                    '*******************************************************
                    'SE MODIFICO EL DIA 31-01-2018, NO MANDABAMOS NADA EN 
                    'EXENTO y GRAVADO DEL CONCEPTO 45A
                    '*******************************************************
                    '############################################################################################################
                    '######################################################################################################
                    '******************************************************************************************************

                    .Item("45A").Exento = 0
                    ' Exento is forced to 0 for every branch, so Gravado always equals Total,
                    ' including when Total is 0.
                    .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                End With

            Catch ex As Exception
                ' The error is shown and swallowed, so the caller continues with whatever values
                ' "45A" had reached before the failure, for example a missing collection key.
                MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Computes "46" from one of three captured inputs when the global Subsidio_Incap switch is
        ''' on. The same switch then decides whether the amount is reported as exempt or taxable.
        ''' </summary>
        Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    ' A value of 0 disables the concept entirely, leaving Total, Exento and
                    ' Gravado of "46" untouched.
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. Cap1 is
                        ' days at 40% of the daily wage, so 400 * 0.4 * 3 = 480. Cap2 is days at
                        ' the full daily wage. Cap3 is a fixed amount. If all three are zero,
                        ' Total keeps its previous value.
                        If .Item("46").Cap1 <> 0 Then
                            .Item("46").Total = (mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1)
                        ElseIf .Item("46").Cap2 <> 0 Then
                            .Item("46").Total = (mTRABAJADOR.SueldoDiario * .Item("46").Cap2)
                        ElseIf .Item("46").Cap3 <> 0 Then
                            .Item("46").Total = .Item("46").Cap3
                        End If

                        ' Setting 1 makes the whole amount taxable and 2 makes it exempt. Any
                        ' other nonzero setting computes Total but leaves Exento and Gravado as
                        ' they were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            .Item("46").Exento = 0
                            .Item("46").Gravado = .Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            .Item("46").Exento = .Item("46").Total
                            .Item("46").Gravado = 0
                        End If
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Takes the first nonzero of Cap1, Cap2, Cap3 as the "50" amount, adds it to "PGR1" and
        ''' reports it as fully taxable.
        ''' </summary>
        Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Total = .Item("50").Cap1
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    End If

                    ' Adds to "PGR1" rather than assigning, so this must run before the
                    ' withholding methods read "PGR1". Each call in the same pass adds the amount
                    ' again. With no capture, whatever Total already held is added.
                    .Item("PGR1").Total += .Item("50").Total
                    .Item("50").Exento = 0
                    .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
                End With


            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same pattern as p_50 for "56B": first nonzero capture in the order Cap1, Cap2, Cap3,
        ''' added into "PGR1", reported fully taxable. It has the same ordering and repeat-call
        ''' rules.
        ''' </summary>
        Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                With mCONCEPTOS
                    If .Item("56B").Cap1 <> 0 Then
                        .Item("56B").Total = .Item("56B").Cap1
                    ElseIf .Item("56B").Cap2 <> 0 Then
                        .Item("56B").Total = .Item("56B").Cap2
                    ElseIf .Item("56B").Cap3 <> 0 Then
                        .Item("56B").Total = .Item("56B").Cap3
                    End If

                    .Item("PGR1").Total += .Item("56B").Total
                    .Item("56B").Exento = 0
                    .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
                End With


            Catch ex As Exception
                MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Copies Cap1 into "890Z" only when the concept is captured; otherwise Total is left as it
        ''' was. The outer With mTRABAJADOR is not referenced, because the inner block binds every
        ''' leading dot to mCONCEPTOS.
        ''' </summary>
        Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("890Z").Capturado = True Then
                            .Item("890Z").Total = .Item("890Z").Cap1
                        End If
                    End With

                End With

            Catch ex As Exception
                MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Mirror of p_890Z_AJUSTE_ for "590Z": Cap1 becomes Total only when captured, and the
        ''' uncaptured Total is untouched.
        ''' </summary>
        Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("590Z").Capturado = True Then
                            .Item("590Z").Total = .Item("590Z").Cap1
                        End If
                    End With

                End With

            Catch ex As Exception
                MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Computes "51B" as extra withholding on annual-type payments ("08A", "31", "31A") whose
        ''' Reglamento is 86. It uses a marginal-rate method: tax is computed on the monthly wage
        ''' with and without one month's share of the payment, and the resulting rate is applied to
        ''' the full payment. Indemnity and "31"/"31A" amounts are kept in separate buckets before
        ''' being summed.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS
                    Dim DaysMonth As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    ' Monthly wage always uses a fixed 30 days, independent of the calendar month.
                    Dim mSueldoMensual As Double = mTRABAJADOR.SueldoDiario * 30

                    Dim mISR_DIAS, mISR_DIAS_INDM, mISR_DIAS_PTU As Double
                    mISR_DIAS_INDM = 0 : mISR_DIAS_PTU = 0
                    Dim mCALCULO1, mCALCULO2, mCALCULO3 As New CLS_IMPUESTOS

                    Dim mCalculo1_ISPT, mCalculo2_ISPT As Double

                    ' mCALCULO1 holds the tax on the plain monthly wage and serves as the
                    ' reference for every increment below.
                    mCALCULO1.CalculoReglamento113SinSubsEmp_(mSueldoMensual)

                    ' A captured "51B" replaces the whole calculation with Cap1.
                    If .Item("51B").Capturado = True Then
                        .Item("51B").Total = .Item("51B").Cap1
                    Else

                        If .Item("08A").Reglamento = 86 Then
                            Dim mmSalario As Double = .Item("08A").Total
                            ' One month's share of the annual payment is amount/365*30.4. For
                            ' example, 36500 gives 100*30.4 = 3040.
                            Dim mPHP As Double = (mmSalario / 365) * 30.4
                            Dim mMasUnMes As Double = mSueldoMensual + mPHP
                            mCALCULO2.CalculoReglamento113SinSubsEmp_(mMasUnMes)
                            ' The tax increase divided by the added share is the effective rate of
                            ' that extra month, applied to the full amount. If adding 3040 raises
                            ' the tax by 608, the rate is 0.2 and the withholding is 36500 * 0.2 =
                            ' 7300.
                            Dim mDiferencial As Double = mCALCULO2.ISPT - mCALCULO1.ISPT
                            ' A zero amount gives a zero share; this branch skips the division so
                            ' the contribution stays 0.
                            If mPHP <> 0 Then
                                Dim mDiferencialCalc As Double = mDiferencial / mPHP
                                mISR_DIAS_INDM += (mmSalario * mDiferencialCalc)
                            Else
                                mISR_DIAS_INDM += 0
                            End If
                        Else
                            mISR_DIAS_INDM += 0
                        End If

                        ' For "31" only the part not covered by "EX31" is used, so an amount fully
                        ' matched by "EX31" contributes nothing.
                        If .Item("31").Reglamento = 86 Then
                            Dim mmSalario As Double = .Item("31").Total - .Item("EX31").Total
                            Dim mPHP As Double = (mmSalario / 365) * 30.4

                            Dim mMasUnMes As Double = mSueldoMensual + mPHP
                            ' mCALCULO2 is reused for each concept. Every call recomputes its ISPT
                            ' before it is read, so earlier results do not carry over.
                            mCALCULO2.CalculoReglamento113SinSubsEmp_(mMasUnMes)
                            Dim mDiferencial As Double = mCALCULO2.ISPT - mCALCULO1.ISPT
                            If mPHP <> 0 Then
                                Dim mDiferencialCalc As Double = mDiferencial / mPHP
                                mISR_DIAS_PTU += (mmSalario * mDiferencialCalc)
                            Else
                                mISR_DIAS_PTU += 0
                            End If
                        Else
                            mISR_DIAS_PTU += 0
                        End If

                        If .Item("31A").Reglamento = 86 Then
                            ' "31A" uses its full Total and adds to the same bucket as "31".
                            Dim mmSalario As Double = .Item("31A").Total
                            Dim mPHP As Double = (mmSalario / 365) * 30.4
                            Dim mMasUnMes As Double = mSueldoMensual + mPHP 'SUMA 1 MES DE DIAS
                            mCALCULO2.CalculoReglamento113SinSubsEmp_(mMasUnMes)
                            Dim mDiferencial As Double = mCALCULO2.ISPT - mCALCULO1.ISPT
                            If mPHP <> 0 Then
                                Dim mDiferencialCalc As Double = mDiferencial / mPHP
                                mISR_DIAS_PTU += (mmSalario * mDiferencialCalc)
                            Else
                                mISR_DIAS_PTU += 0
                            End If
                        Else
                            mISR_DIAS_PTU += 0
                        End If

                        ' Both buckets are summed, and a negative result, which can arise if the
                        ' tax table yields a lower ISPT on the larger income, is clamped to 0.
                        .Item("51B").Total = mISR_DIAS_PTU + mISR_DIAS_INDM
                        If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Delegates the whole "51" calculation to CalculaISRNominaSegunTabla. Being Overridable, a
        ''' derived formula class can substitute its own version. Failures inside the delegate are
        ''' reported by this method's message box.
        ''' </summary>
        Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Exit Function

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
            End Try

        End Function

        'esta es la sub que se dejo de usar 12/01/2016
        Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            ' Computes monthly-table withholding for the period. The taxable base ("PGR1" plus
            ' "PSGR") is either the actual monthly total at month end or a projection from the
            ' daily average. Tax and credit are taken from the tables and scaled back to this
            ' period. The net of "IMP1" minus "CRED" is then split into "51" (amount owed) or
            ' "51A" (negative credit). Month-end refund rules and captured overrides are applied
            ' last.
            Try

                ' Within nested With blocks only the innermost, mCONCEPTOS, applies to leading
                ' dots; annual values are always reached through the explicit mANUALES name.
                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO
                            With mCONCEPTOS


                                ' DiasProyecta is the number of days a month is projected to, used
                                ' both to scale the daily average up and the monthly tax back
                                ' down.
                                Dim ttPeriodosMes As Double = gPARAMS02.DiasProyecta
                                '' *****************************
                                Dim mDiasTrabVarios As Double = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                                ' Net days here include "DIASC" and do not add "DIASO", unlike the
                                ' day count in p_45A_ComplementoVales.
                                mDiasTrabVarios -= .Item("DAUS").Total

                                'complemento periodos anteriores
                                '' *****************************
                                Dim mDiasTrabAnteriores As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                                ' Same net-day rule for earlier periods of the month; mDiasTotales
                                ' is derived from both counts.
                                mDiasTrabAnteriores -= mANUALES.Item("DAUS").AcumuladoMensual
                                '' *****************************
                                Dim mDiasTotales As Double = mDiasTrabVarios + mDiasTrabAnteriores

                                'Modificacion 2015.06.23 Sale diferencia en cociente de subsidio y otras percepciones
                                '#########################################################################
                                'Modificacion 2017.08.18
                                'MODIFICAMOS CUANDO ALTA Y BAJA EN EL MISMO PERIODO SALE EL PGR1 DOS VECES 17/08/2017
                                '#########################################################################
                                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then

                                    ' Only a positive combined "PGR1" and "PSGR" reaches the table
                                    ' lookups. Otherwise "IMP1", "SUBS" and "CRED" are zeroed.
                                    Dim PGR1_X_trvarios As Double

                                    ' At month end the base is the real monthly total (accumulated
                                    ' plus current). Otherwise it is the per-day average times
                                    ' DiasProyecta: with nothing accumulated, "PGR1" 7500, 15 days
                                    ' and DiasProyecta 30.4, the base is 7500/15*30.4 = 15200.
                                    ' With no paid days the base is 0.
                                    If mPERIODO.IsMesFin = True Then
                                        PGR1_X_trvarios = IIf(mDiasTrabVarios > 0, ((mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total)), 0)
                                    Else
                                        PGR1_X_trvarios = IIf(mDiasTrabVarios > 0, (((mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / mDiasTrabVarios) * ttPeriodosMes), 0)
                                    End If

                                    ' The first nonzero capture of "PGR1" replaces both its Total
                                    ' and the base, taking the captured figure as the monthly base
                                    ' as is.
                                    If .Item("PGR1").Cap1 <> 0 Then
                                        .Item("PGR1").Total = .Item("PGR1").Cap1
                                        PGR1_X_trvarios = .Item("PGR1").Total
                                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                                        .Item("PGR1").Total = .Item("PGR1").Cap2
                                        PGR1_X_trvarios = .Item("PGR1").Total
                                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                                        .Item("PGR1").Total = .Item("PGR1").Cap3
                                        PGR1_X_trvarios = .Item("PGR1").Total
                                    End If

                                    'Abril_2014 
                                    Dim TI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1_X_trvarios)
                                    Dim TISinSubs As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1_X_trvarios)
                                    ' The table 115 entry supplies the credit through its
                                    ' CuotaFija; the table 113 entry supplies the tax brackets.
                                    Dim TIic As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1_X_trvarios)

                                    Dim Im1_Calc, Limite_Inferior, Cuota_Fija, Excedente As Double
                                    Limite_Inferior = TI.LimiteInferior
                                    Cuota_Fija = TI.CuotaFija
                                    Excedente = TI.Excedente / 100
                                    ' Bracket formula: (base − LimiteInferior) * Excedente% +
                                    ' CuotaFija. With base 15200, LimiteInferior 10000, Excedente
                                    ' 20 and CuotaFija 1000, the tax is 5200*0.2 + 1000 = 2040.
                                    Im1_Calc = ((PGR1_X_trvarios - Limite_Inferior) * Excedente) + Cuota_Fija
                                    ' At month end tax already withheld this month is subtracted.
                                    ' Otherwise the monthly tax is scaled back to this period's
                                    ' days: 2040/30.4*15 ≈ 1006.58.
                                    If mPERIODO.IsMesFin = True Then
                                        Im1_Calc -= mANUALES.Item("IMP1").AcumuladoMensual
                                    Else
                                        Im1_Calc = ((Im1_Calc / ttPeriodosMes) * mDiasTrabVarios)
                                    End If

                                    .Item("IMP1").Total = Im1_Calc
                                    ' A captured "IMP1" replaces the computed tax after all
                                    ' scaling.
                                    If .Item("IMP1").Capturado = True Then .Item("IMP1").Total = .Item("IMP1").Cap1

                                    'traer el subsidio al empleo : 
                                    .Item("SUBS").Total = 0

                                    Dim Crd1_Calc, mcredito_Calc_SubSemSPaso As Double
                                    Crd1_Calc = TIic.CuotaFija
                                    ' At month end the remaining credit is prorated by paid days
                                    ' over mPERIODO.Dias. Otherwise it uses the same DiasProyecta
                                    ' scaling as the tax.
                                    If mPERIODO.IsMesFin = True Then
                                        Crd1_Calc -= mANUALES.Item("CRED").AcumuladoMensual
                                        Crd1_Calc = (Crd1_Calc / mPERIODO.Dias) * mDiasTrabVarios
                                    Else

                                        Crd1_Calc = ((Crd1_Calc / ttPeriodosMes) * mDiasTrabVarios)

                                    End If
                                    .Item("CRED").Total = Crd1_Calc

                                    ' A captured "CRED" replaces the computed credit.
                                    If .Item("CRED").Capturado = True Then .Item("CRED").Total = .Item("CRED").Cap1

                                Else
                                    .Item("IMP1").Total = 0
                                    .Item("SUBS").Total = 0
                                    .Item("CRED").Total = 0
                                End If

                                ' The net sign chooses the concept: positive goes to "51",
                                ' negative to "51A" as a negative value. An exact zero leaves both
                                ' as they were.
                                Dim mISRperi_Neto As Double = .Item("IMP1").Total - .Item("CRED").Total

                                If mISRperi_Neto > 0 Then
                                    .Item("51").Total = mISRperi_Neto
                                    .Item("51A").Total = 0

                                ElseIf mISRperi_Neto < 0 Then
                                    .Item("51").Total = 0
                                    .Item("51A").Total = mISRperi_Neto
                                End If

                                ' The month-end adjustment runs only when the worker has positive
                                ' total perceptions ("PERC").
                                If mPERIODO.IsMesFin = True And .Item("PERC").Total > 0 Then

                                    Dim mDaysMonth As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                                    ' Days for this adjustment drop both absences and incapacity
                                    ' days, taking "DINCAP" as an absolute value so a negative
                                    ' entry still subtracts. Current and accumulated days are
                                    ' combined.
                                    Dim mDiasTrabVariosQNCV As Double = 0

                                    mDiasTrabVariosQNCV += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                                    mDiasTrabVariosQNCV -= (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                                    mDiasTrabVariosQNCV += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                    mDiasTrabVariosQNCV -= (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                                    ' When refunds apply and tax went negative, "800" receives
                                    ' that tax as a positive amount and "51A" becomes the credit
                                    ' prorated by calendar days. For example, CRED 300, a 31-day
                                    ' month and 28 days give −270.97.
                                    If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then

                                        .Item("800").Total = (.Item("IMP1").Total * -1)
                                        .Item("51").Total = 0
                                        .Item("51A").Total = (.Item("CRED").Total / mDaysMonth) * mDiasTrabVariosQNCV * (-1)

                                        If .Item("PERC").Total <= 0 Then 'PERC : TOTAL DE PERCEPCIONES DEL TRABAJADOR
                                            .Item("IMP1").Total = 0
                                            .Item("CRED").Total = 0
                                            .Item("800").Total = 0
                                        End If

                                    ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                                        ' Without refund eligibility a negative tax clears tax,
                                        ' credit and both "51" concepts.
                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("51").Total = 0
                                        .Item("51A").Total = 0

                                    End If

                                End If

                                ' Captured "51" or "51A" override everything above. "51A" is
                                ' checked last, so if both are captured "51A" wins and "51" ends
                                ' at 0.
                                If .Item("51").Capturado Then
                                    .Item("51").Total = .Item("51").Cap1
                                    .Item("51A").Total = 0

                                End If

                                If .Item("51A").Capturado Then
                                    .Item("51").Total = 0
                                    .Item("51A").Total = .Item("51A").Cap1

                                End If


                            End With
                        End With
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Projects the month's taxable base from the periods still to be paid and computes the
        ''' monthly tax and credit on that projection. It subtracts what was already withheld or
        ''' credited and spreads the remainder evenly over the remaining periods. The net is split
        ''' into "51" or "51A", with captured values overriding.
        ''' </summary>
        Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try

                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO
                            With mCONCEPTOS

                                Dim Limite_Inferior, Cuota_Fija, Excedente, Credito, PGR1_Total, ISPT_Calc As Double

                                Dim TI, TISinSubs As CLS_TABLAS_IMPUESTOS
                                Dim TIic As CLS_TABLAS_IMPUESTOS

                                ' Remaining periods of the month including the current one. With 4
                                ' periods and the current being 2, the result is 3. Values of 0 or
                                ' below are clamped to 1 so the later divisions never use zero.
                                Dim mDiasPagados As Integer = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1

                                If mDiasPagados <= 0 Then
                                    mDiasPagados = 1
                                End If
                                ' A captured "PGR1" becomes the monthly base by itself, without
                                ' adding accumulations.
                                If .Item("PGR1").Capturado = True Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    PGR1_Total = .Item("PGR1").Total
                                Else
                                    ' The projection assumes each remaining period earns the
                                    ' current "PGR1". With 10000 accumulated, 5000 current and 3
                                    ' remaining, the base is 5000*3 + 10000 = 25000.
                                    PGR1_Total = ((.Item("PGR1").Total * mDiasPagados) + mANUALES.Item("PGR1").AcumuladoMensual)
                                End If

                                ' The gate checks the current period's "PGR1" Total, not the
                                ' projected base, so a period with no earnings zeroes "IMP1",
                                ' "CRED" and "SUBS" even if earlier periods had income.
                                If .Item("PGR1").Total > 0 Then

                                    TI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1_Total)
                                    TISinSubs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1_Total)
                                    TIic = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1_Total)

                                    If .Item("IMP1").Capturado = True Then
                                        .Item("IMP1").Total = .Item("IMP1").Cap1
                                    Else

                                        Limite_Inferior = TI.LimiteInferior
                                        Cuota_Fija = TI.CuotaFija
                                        Excedente = TI.Excedente / 100

                                        ' Bracket formula on the projected monthly base, minus tax
                                        ' already withheld this month.
                                        ISPT_Calc = ((PGR1_Total - Limite_Inferior) * Excedente) + Cuota_Fija

                                        .Item("IMP1").Total = (ISPT_Calc - mANUALES.Item("IMP1").AcumuladoMensual)
                                    End If

                                    '#####################################################################
                                    'Modificacion 2016.09.09
                                    'Mandamos el ISR correspondiente al periodo contratado 

                                    If .Item("CRED").Capturado = True Then
                                        .Item("CRED").Total = .Item("CRED").Cap1
                                    Else
                                        ' The table 115 CuotaFija is the monthly credit, minus
                                        ' credit already given this month.
                                        Credito = TIic.CuotaFija
                                        .Item("CRED").Total = Credito - mANUALES.Item("CRED").AcumuladoMensual
                                    End If

                                    ' Obtiene el ISR a retener de acuerdo al reglamento 111 Articulo 115

                                    .Item("IMP1").Total = .Item("IMP1").Total / mDiasPagados
                                    ' Both tax and credit are divided by the remaining periods,
                                    ' and this applies to captured values too. A remaining tax of
                                    ' 2000 over 3 periods gives about 666.67 now.
                                    .Item("CRED").Total = .Item("CRED").Total / mDiasPagados


                                Else
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("SUBS").Total = 0
                                End If

                                ' A positive net goes to "51" and a negative net to "51A". A net
                                ' of exactly zero leaves both concepts unchanged.
                                Dim mISR_Neto As Double = .Item("IMP1").Total - .Item("CRED").Total

                                If mISR_Neto > 0 Then
                                    .Item("51").Total = mISR_Neto
                                    .Item("51A").Total = 0
                                ElseIf mISR_Neto < 0 Then
                                    .Item("51").Total = 0
                                    .Item("51A").Total = mISR_Neto
                                End If


                                ' A captured "51" takes the first nonzero of Cap1, Cap2, Cap3 and
                                ' clears "51A".
                                If .Item("51").Capturado = True Then
                                    If .Item("51").Cap1 <> 0 Then
                                        .Item("51").Total = .Item("51").Cap1
                                    ElseIf .Item("51").Cap2 <> 0 Then
                                        .Item("51").Total = .Item("51").Cap2
                                    ElseIf .Item("51").Cap3 <> 0 Then
                                        .Item("51").Total = .Item("51").Cap3
                                    End If

                                    .Item("51A").Total = 0

                                End If

                                ' "51A" is handled last, so when both are captured "51A" keeps its
                                ' value and "51" ends at 0.
                                If .Item("51A").Capturado = True Then
                                    If .Item("51A").Cap1 <> 0 Then
                                        .Item("51A").Total = .Item("51A").Cap1
                                    ElseIf .Item("51A").Cap2 <> 0 Then
                                        .Item("51A").Total = .Item("51A").Cap2
                                    ElseIf .Item("51A").Cap3 <> 0 Then
                                        .Item("51A").Total = .Item("51A").Cap3
                                    End If
                                    .Item("51").Total = 0
                                End If


                            End With
                        End With
                    End With
                End With


            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
                Exit Function
            End Try

        End Function

        ''' <summary>
        ''' Delegates to CalculaISRNominaIncisoCMixto, passing the Operacion text through unchanged.
        ''' It is Overridable so a derived formula class can replace it, and failures in the
        ''' delegate are reported here.
        ''' </summary>
        Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal Operacion As String)
            Try
                CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
                Exit Function
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
            End Try

        End Function
    End Class

End Namespace
