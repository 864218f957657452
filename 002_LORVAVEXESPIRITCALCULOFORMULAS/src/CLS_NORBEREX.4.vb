' Computes a worker's deduction concepts for one period by reading totals from a collection of
' concepts keyed by string codes and writing results into the Total of other concepts in that same
' collection. The code methods share one pattern: compute a value, then, if the concept is marked
' Capturado, replace it with the first nonzero of Cap1, Cap2 and Cap3. The methods depend on each
' other through the collection. The 51 methods need PGR1 filled in first and write IMP1 and CRED
' before netting them into 51 or 51A, and several methods write 51B, so whichever runs last
' decides it. Each method catches its own exceptions and shows them in a message box, so totals
' written before the failure stay as they are.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Nets a table-based tax against a table-based credit, both looked up by the period's
    ''' Tabla_Ispt name and taken on the period's PGR1 alone. Example: IMP1 500 and CRED 200 give 51
    ''' = 300 and 51A = 0, while IMP1 100 and CRED 250 give 51 = 0 and 51A = -150, so 51A keeps the
    ''' negative sign.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gPERIODO As CLS_PERIODO

        Dim lPGR1 As Double

        Dim lIMP1 As Double
        Dim lCRED As Double
        Dim lTotal As Double
        Try
            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS
            gPERIODO = mPERIODO
            ' PGR1 must already hold this period's amount. When it is zero or negative, neither
            ' table is consulted and both IMP1 and CRED end as 0.
            lPGR1 = gCONCEPTOS("PGR1").Total

            lIMP1 = 0
            lCRED = 0

            If lPGR1 > 0 Then
                lIMP1 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, lPGR1)
                lCRED = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, lPGR1)
            End If


            ' IMP1 and CRED are written without checking Capturado, so any captured value on them
            ' is overwritten here, unlike in d_51_Ispt.
            gCONCEPTOS("IMP1").Total = lIMP1
            gCONCEPTOS("CRED").Total = lCRED

            lTotal = gCONCEPTOS("IMP1").Total - gCONCEPTOS("CRED").Total

            If lTotal > 0 Then
                gCONCEPTOS("51").Total = lTotal
                gCONCEPTOS("51A").Total = 0
            Else
                gCONCEPTOS("51").Total = 0
                gCONCEPTOS("51A").Total = lTotal
            End If


            ' A captured 51 always clears 51A. If all three Cap fields are zero, 51 keeps the
            ' computed net.
            If gCONCEPTOS("51").Capturado = True Then    'si la 51 esta capturada
                gCONCEPTOS("51A").Total = 0
                If gCONCEPTOS("51").Cap1 <> 0 Then
                    gCONCEPTOS("51").Total = gCONCEPTOS("51").Cap1
                ElseIf gCONCEPTOS("51").Cap2 <> 0 Then
                    gCONCEPTOS("51").Total = gCONCEPTOS("51").Cap2
                ElseIf gCONCEPTOS("51").Cap3 <> 0 Then
                    gCONCEPTOS("51").Total = gCONCEPTOS("51").Cap3
                End If
            End If

            ' This block runs after the 51 block, so when both concepts are captured, 51 ends at 0
            ' and 51A holds its captured value.
            If gCONCEPTOS("51A").Capturado = True Then    'si la 51A esta capturada
                gCONCEPTOS("51").Total = 0
                If gCONCEPTOS("51A").Cap1 <> 0 Then
                    gCONCEPTOS("51A").Total = gCONCEPTOS("51A").Cap1
                ElseIf gCONCEPTOS("51A").Cap2 <> 0 Then
                    gCONCEPTOS("51A").Total = gCONCEPTOS("51A").Cap2
                ElseIf gCONCEPTOS("51A").Cap3 <> 0 Then
                    gCONCEPTOS("51A").Total = gCONCEPTOS("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The message carries the worker's Clave, so a failure can be traced to one worker.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes IMP1 from a bracket table, CRED from a second table, and nets them into 51 or 51A.
    ''' A period with IsMesInicio is prorated by days. Any other period is cumulative: the month's
    ''' accumulated PGR1 is added to the base, and the accumulated IMP1 and CRED are subtracted, so
    ''' this period carries only the increment.
    ''' </summary>
    Public Overridable Function d_51_Ispt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gPERIODO As CLS_PERIODO
        Dim gANUALES As CLS_COLLECTION_CONCEPTOS

        Dim lDias As Double
        Dim lDiasAnteriores As Double
        Dim lPGR1 As Double
        Dim lPorcientoAplicableSobreExedente As Double
        Dim lExedente As Double
        Dim lISPT_Neto As Double
        Dim lImpuesto1 As Double
        Dim lCuotaFija As Double
        Dim lLimiteInferior As Double
        Dim lCreditoSalrio As Double
        Dim lImp1 As Double
        Dim lCetes As Double


        Dim lTablaISRMensual11 As CLS_TABLAS_IMPUESTOS
        Dim lTablaISRMensual12 As CLS_TABLAS_IMPUESTOS
        Dim lTablaISRMensual13 As CLS_TABLAS_IMPUESTOS


        Try
            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS
            gPERIODO = mPERIODO
            gANUALES = mANUALES

            ' Counts DVIG, DVAC, DPEND and DICG. lDias is read only in the IsMesInicio branches
            ' and when PGR1 is captured.
            lDias = gCONCEPTOS("DVIG").Total + gCONCEPTOS("DVAC").Total + gCONCEPTOS("DPEND").Total + gCONCEPTOS("DICG").Total
            lDiasAnteriores = gANUALES("DVIG").AcumuladoMensual + gANUALES("DPEND").AcumuladoMensual + gANUALES("DVAC").AcumuladoMensual

            ' Example with IsMesInicio: PGR1 3000 over 15 days gives 3000 / 15 * 30.42 = 6084.
            ' With zero days the base is 0. Otherwise: PGR1 3000 plus an accumulated 3200 gives
            ' 6200.
            If gPERIODO.IsMesInicio = True Then

                If lDias > 0 Then
                    lPGR1 = gCONCEPTOS("PGR1").Total / lDias * 30.42
                Else
                    lPGR1 = 0
                End If

            Else
                lPGR1 = gCONCEPTOS("PGR1").Total + gANUALES("PGR1").AcumuladoMensual
            End If


            ' A captured PGR1 overwrites the concept's own Total, then the base is rebuilt as
            ' Total / lDias * 30 in both modes. Example: Cap1 4500 over 15 days gives 9000. If all
            ' Caps are zero, the base is still rebuilt from the existing Total.
            If gCONCEPTOS("PGR1").Capturado = True Then
                If gCONCEPTOS("PGR1").Cap1 <> 0 Then
                    gCONCEPTOS("PGR1").Total = gCONCEPTOS("PGR1").Cap1
                ElseIf gCONCEPTOS("PGR1").Cap2 <> 0 Then
                    gCONCEPTOS("PGR1").Total = gCONCEPTOS("PGR1").Cap2
                ElseIf gCONCEPTOS("PGR1").Cap3 <> 0 Then
                    gCONCEPTOS("PGR1").Total = gCONCEPTOS("PGR1").Cap3
                End If

                lPGR1 = If(lDias > 0, gCONCEPTOS("PGR1").Total / lDias * 30, 0)
            End If

            ' LimiteInferior, CuotaFija and Excedente are read from the GetTablaImpuestos113 row.
            ' The credit below is read from the CuotaFija of the GetTablaImpuestos115 row. Each
            ' row is chosen by the same base.
            lTablaISRMensual11 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lPGR1)
            lTablaISRMensual12 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lPGR1)
            lTablaISRMensual13 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lPGR1)

            lLimiteInferior = lTablaISRMensual11.LimiteInferior
            lCuotaFija = lTablaISRMensual11.CuotaFija
            lPorcientoAplicableSobreExedente = lTablaISRMensual11.Excedente / 100

            ' Tax = (base − lower limit) × rate% + fixed fee. Example: base 6084, limit 5000, rate
            ' 10 and fee 300 give 1084 × 0.10 + 300 = 408.4.
            lExedente = (lPGR1 - lLimiteInferior)
            lImpuesto1 = (lExedente * lPorcientoAplicableSobreExedente) + lCuotaFija


            ' Continuing the example, a first-month period over 15 days gets 408.4 / 30.42 × 15 ≈
            ' 201.4. A later period with 250 already accumulated gets 408.4 − 250 = 158.4. That
            ' result can be negative.
            If gPERIODO.IsMesInicio = True Then
                gCONCEPTOS("IMP1").Total = (lImpuesto1 / 30.42) * lDias
            Else
                gCONCEPTOS("IMP1").Total = lImpuesto1 - gANUALES("IMP1").AcumuladoMensual
            End If

            ' The override is applied before netting, so a captured IMP1 flows into 51 or 51A.
            If gCONCEPTOS("IMP1").Capturado = True Then
                If gCONCEPTOS("IMP1").Cap1 <> 0 Then
                    gCONCEPTOS("IMP1").Total = gCONCEPTOS("IMP1").Cap1
                ElseIf gCONCEPTOS("IMP1").Cap2 <> 0 Then
                    gCONCEPTOS("IMP1").Total = gCONCEPTOS("IMP1").Cap2
                ElseIf gCONCEPTOS("IMP1").Cap3 <> 0 Then
                    gCONCEPTOS("IMP1").Total = gCONCEPTOS("IMP1").Cap3
                End If
            End If


            ' The credit follows the same rule as the tax: prorated by days in a first month,
            ' otherwise reduced by the accumulated CRED.
            lCreditoSalrio = lTablaISRMensual13.CuotaFija

            If gPERIODO.IsMesInicio = True Then
                gCONCEPTOS("CRED").Total = (lCreditoSalrio / 30.42) * lDias
            Else
                gCONCEPTOS("CRED").Total = lCreditoSalrio - gANUALES("CRED").AcumuladoMensual
            End If

            If gCONCEPTOS("CRED").Capturado = True Then
                If gCONCEPTOS("CRED").Cap1 <> 0 Then
                    gCONCEPTOS("CRED").Total = gCONCEPTOS("CRED").Cap1
                ElseIf gCONCEPTOS("CRED").Cap2 <> 0 Then
                    gCONCEPTOS("CRED").Total = gCONCEPTOS("CRED").Cap2
                ElseIf gCONCEPTOS("CRED").Cap3 <> 0 Then
                    gCONCEPTOS("CRED").Total = gCONCEPTOS("CRED").Cap3
                End If
            End If


            lISPT_Neto = gCONCEPTOS("IMP1").Total - gCONCEPTOS("CRED").Total

            If lISPT_Neto > 0 Then
                gCONCEPTOS("51").Total = lISPT_Neto
                gCONCEPTOS("51A").Total = 0
            Else
                gCONCEPTOS("51").Total = 0
                gCONCEPTOS("51A").Total = lISPT_Neto
            End If


            ' Unlike d_51_ISPT_SegunTabla, a captured 51 here leaves 51A at its computed value.
            If gCONCEPTOS("51").Capturado = True Then
                If gCONCEPTOS("51").Cap1 <> 0 Then
                    gCONCEPTOS("51").Total = gCONCEPTOS("51").Cap1
                ElseIf gCONCEPTOS("51").Cap2 <> 0 Then
                    gCONCEPTOS("51").Total = gCONCEPTOS("51").Cap2
                ElseIf gCONCEPTOS("51").Cap3 <> 0 Then
                    gCONCEPTOS("51").Total = gCONCEPTOS("51").Cap3
                End If
            End If

            ' Only the Cap1 branch clears 51. The Cap2 and Cap3 branches leave 51 as it stood. The
            ' last ElseIf is reached only when all three Caps are zero, and it sets 51A to 0.
            If gCONCEPTOS("51A").Capturado = True Then
                If gCONCEPTOS("51A").Cap1 <> 0 Then
                    gCONCEPTOS("51").Total = 0
                    gCONCEPTOS("51A").Total = gCONCEPTOS("51A").Cap1
                ElseIf gCONCEPTOS("51A").Cap2 <> 0 Then
                    gCONCEPTOS("51A").Total = gCONCEPTOS("51A").Cap2
                ElseIf gCONCEPTOS("51A").Cap3 <> 0 Then
                    gCONCEPTOS("51A").Total = gCONCEPTOS("51A").Cap3
                ElseIf gCONCEPTOS("51A").Cap1 = 0 Then
                    gCONCEPTOS("51A").Total = 0
                End If
            End If


        Catch ex As Exception
            ' The message carries the worker's Clave so the failing worker can be identified.
            MessageBox.Show("d_51_ISR_ (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes 51B as the extra tax the gravable amount adds on top of projected salary, turned
    ''' into an effective rate and applied to the whole amount. Example: DiasProyecta 30 and
    ''' SueldoDiario 200 give salary 6000. An amount of 3650 gives a portion of 3650 / 365 × 30 =
    ''' 300. If the tax on 6300 is 650 and on 6000 is 600, the rate is 50 / 300 ≈ 0.1667 and 51B ≈
    ''' 608.33.
    ''' </summary>
    Public Overridable Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lSALARIO As Double
        Dim lGRAVADO As Double
        Dim lDIAS As Integer
        Dim PTU As Double
        Dim lDias_Exento As Double

        Dim lTOTAL As Double
        Dim lISPT_SUMA As Double
        Dim lRES As DataTable = New DataTable
        Dim lPAR As BindingManagerBase
        Dim lInpc As Double
        Dim lCOMANDO As SqlCommand
        Dim liLoncherano As Double
        Dim lCUENTA As Double
        Dim lISPT As Double
        Dim lAUXILIAR As DataTable
        Dim lBONO As Double
        Dim lISPT_BONO As Double
        Dim lFACTORISPT As Double
        Dim lGRAVABLE As Double
        Dim lDataRow As DataRow
        Dim lCONEXION As SqlConnection
        Dim lDIASPC As String
        Dim lDIASD As Double
        Dim lDIASPCT As Double
        Dim lDIASDT As Double
        Dim lADAPTADOR As SqlDataAdapter
        Dim lFACTOR_PC_ISPT As Double
        Dim lFACTOR_PC As Double


        Dim lCLS_IMPUESTOS_SALDOS As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim lCLS_IMPUESTOS_SALDOS_BASE As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim lCLS_IMPUESTOS_SALDOS_NUEVO As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gPERIODO As CLS_PERIODO

        Dim gTRABAJADOR As CLS_TRABAJADORc

        Try
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS

            ' lDIAS is an Integer, so the projected days are taken as a whole number.
            lDIAS = gPARAMS02.DiasProyecta

            lSALARIO = mTRABAJADOR.SueldoDiario * lDIAS
            ' The base object's ISPT holds the tax on salary alone and is read later as the
            ' subtrahend.
            lCLS_IMPUESTOS_SALDOS_BASE.CalculoReglamento113_(lSALARIO)

            ' The amount is 30 plus 30A minus EX30 plus 29. Only its share over DiasProyecta out
            ' of 365 is added to salary.
            PTU = gCONCEPTOS("30").Total + gCONCEPTOS("30A").Total - gCONCEPTOS("EX30").Total + gCONCEPTOS("29").Total
            lGRAVABLE = PTU / 365 * lDIAS 'GRAVABLE

            lISPT_SUMA = lSALARIO + lGRAVABLE
            lCLS_IMPUESTOS_SALDOS_NUEVO.CalculoReglamento113_(lISPT_SUMA)

            lISPT = lCLS_IMPUESTOS_SALDOS_NUEVO.ISPT - lCLS_IMPUESTOS_SALDOS_BASE.ISPT

            ' A zero portion skips the division and gives 51B = 0. A negative amount still passes
            ' through, because only zero is tested.
            If lGRAVABLE <> 0 Then
                lFACTOR_PC = lISPT / lGRAVABLE
                lBONO = PTU * lFACTOR_PC
            Else
                lBONO = 0
            End If


            gCONCEPTOS("51B").Total = lBONO


            ' The final ElseIf is reached only when Cap1, Cap2 and Cap3 are all zero, and then 51B
            ' is forced to 0.
            If gCONCEPTOS("51B").Capturado = True Then
                If gCONCEPTOS("51B").Cap1 <> 0 Then
                    gCONCEPTOS("51B").Total = gCONCEPTOS("51B").Cap1
                ElseIf gCONCEPTOS("51B").Cap2 <> 0 Then
                    gCONCEPTOS("51B").Total = gCONCEPTOS("51B").Cap2
                ElseIf gCONCEPTOS("51B").Cap3 <> 0 Then
                    gCONCEPTOS("51B").Total = gCONCEPTOS("51B").Cap3
                ElseIf gCONCEPTOS("51B").Cap1 = 0 Then
                    gCONCEPTOS("51B").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same marginal-rate technique as d_51B_REGLAMENTO_86_ separately to concepts 31
    ''' and 31A, using a monthly base salary. It sums both results into 51B, so it competes with the
    ''' other writers of 51B for the final value. A source counts only when its Reglamento equals
    ''' 86.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lSALARIO As Double
        Dim lGRAVADO As Double
        Dim lDIAS As Integer
        Dim lISPT31 As Double
        Dim lISPT31A As Double
        Dim lISPT_SUMA As Double

        Dim lPTU31 As Double
        Dim lPTU31A As Double

        Dim lISR As Double
        Dim lISR_TOTAL As Double

        Dim lADAPTADOR As SqlDataAdapter
        Dim lRES As DataTable = New DataTable
        Dim lPAR As BindingManagerBase
        Dim lInpc As Double

        Dim lCOMANDO As SqlCommand
        Dim lLoncherano As Double

        Dim lCUENTA As Double

        Dim lISPT As Double
        Dim lAUXILIAR As DataTable

        Dim lBONO As Double
        Dim lBONO1 As Double
        Dim lBONO2 As Double

        Dim lISPT_BONO As Double

        Dim lFACTORISPT As Double
        Dim lGRAVABLE31 As Double
        Dim lGRAVABLE31A As Double
        Dim lDataRow As DataRow
        Dim lCONEXION As SqlConnection
        Dim lDIASPC As String
        Dim lDIASD As Double
        Dim lDIASPCT As Double
        Dim lDIASDT As Double

        Dim lFACTOR_PC_ISPT31 As Double
        Dim lFACTOR_PC_ISPT31A As Double

        Dim lCLS_IMPUESTOS_SALDOS As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim lCLS_IMPUESTOS_SALDOS_BASE As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim lCLS_IMPUESTOS_SALDOS_NUEVO As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            gCONCEPTOS = mCONCEPTOS

            ' A captured 51B takes Cap1 directly, even when it is zero, and returns before any
            ' computation.
            If gCONCEPTOS("51B").Capturado = True Then
                gCONCEPTOS("51B").Total = gCONCEPTOS("51B").Cap1
                Exit Function
            End If

            lDIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The base salary is SueldoDiario × 30.42. Each portion below uses 30.4 over 365.
            lSALARIO = mTRABAJADOR.SueldoDiario * 30.42

            lCLS_IMPUESTOS_SALDOS_BASE.CalculoReglamento113_(lSALARIO)

            If gCONCEPTOS("31").Reglamento = 86 Then

                ' Source 31 is adjusted by subtracting EX31 and adding 27. Source 31A below is
                ' taken as is.
                lISPT31 = gCONCEPTOS("31").Total - gCONCEPTOS("EX31").Total + gCONCEPTOS("27").Total
                lPTU31 = lISPT31 / 365 * 30.4 'GRAVABLE
                lISPT_SUMA = lSALARIO + lPTU31

                ' The same NUEVO object serves both sources. Its ISPT is read right after each
                ' call, before the second call is made.
                lCLS_IMPUESTOS_SALDOS_NUEVO.CalculoReglamento113_(lISPT_SUMA)

                lISR = lCLS_IMPUESTOS_SALDOS_NUEVO.ISPT - lCLS_IMPUESTOS_SALDOS_BASE.ISPT

                ' Example: amount 3650 gives a portion of 304. If the tax rises by 40, the rate is
                ' 40 / 304 ≈ 0.1316 and the result ≈ 480.3. A zero portion yields 0.
                If lPTU31 <> 0 Then
                    lFACTOR_PC_ISPT31 = lISR / lPTU31
                    lBONO1 = lISPT31 * lFACTOR_PC_ISPT31
                Else
                    lBONO1 = 0
                End If

            Else
                lBONO1 = 0
            End If

            If gCONCEPTOS("31A").Reglamento = 86 Then
                lISPT31A = gCONCEPTOS("31A").Total
                lPTU31A = lISPT31A / 365 * 30.4 'GRAVABLE
                lISPT_SUMA = lSALARIO + lPTU31A

                lCLS_IMPUESTOS_SALDOS_NUEVO.CalculoReglamento113_(lISPT_SUMA)

                lISR = lCLS_IMPUESTOS_SALDOS_NUEVO.ISPT - lCLS_IMPUESTOS_SALDOS_BASE.ISPT

                If lPTU31A <> 0 Then
                    lFACTOR_PC_ISPT31A = lISR / lPTU31A
                    lBONO2 = lISPT31A * lFACTOR_PC_ISPT31A
                Else
                    lBONO2 = 0
                End If

            Else
                lBONO2 = 0
            End If


            ' Example: results of 480.3 from 31 and 120 from 31A give 51B = 600.3. When neither
            ' source has Reglamento 86, 51B becomes 0.
            gCONCEPTOS("51B").Total = (lBONO1 + lBONO2)

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C to PGR3 times a factor of (tax on monthly salary + credit CuotaFija) / monthly
    ''' salary. It takes CLS_TRABAJADOR rather than CLS_TRABAJADORc and has no capture check.
    ''' Example: salary 6084, ISPT 500 and CuotaFija 100 give a factor of 600 / 6084 ≈ 0.0986, and
    ''' PGR3 2000 gives ≈ 197.2.
    ''' </summary>
    Public Overridable Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lSALARIO As Double
        Dim lPTU As Double
        Dim lDIAS As Integer
        Dim lFACTOR As Double = 0
        Dim lTOTAL_ISR As Double

        Dim lCLS_IMPUESTOS_SALDOS As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lCUOTA_FIJA As Double


        Try
            gCONCEPTOS = mCONCEPTOS
            lDIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            lSALARIO = mTRABAJADOR.SueldoDiario * 30.42

            lCLS_IMPUESTOS_SALDOS.CalculoReglamento113_(lSALARIO)

            Dim lTABLA As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lSALARIO)
            lCUOTA_FIJA = lTABLA.CuotaFija

            ' With SueldoDiario 0, this Double division yields NaN or Infinity rather than raising
            ' an exception, and that value reaches 51C.
            lFACTOR = (lCLS_IMPUESTOS_SALDOS.ISPT + lCUOTA_FIJA) / lSALARIO

            lPTU = gCONCEPTOS("PGR3").Total

            lTOTAL_ISR = lPTU * lFACTOR
            gCONCEPTOS("51C").Total = lTOTAL_ISR

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Handles only a captured 51D. A nonzero Cap1 goes into 51B and zeroes 51D. Cap2 or Cap3 goes
    ''' into 51D. Otherwise 51D becomes 0. An uncaptured 51D is left unchanged.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim lCONCEPTO As CLS_CONCEPTO

            lCONCEPTO = mCONCEPTOS("51D")

            If lCONCEPTO.Capturado = True Then
                If lCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("51B").Total = lCONCEPTO.Cap1
                    lCONCEPTO.Total = 0
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If

            Else

            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same as d_51D_AjusteAnualIspt, except Cap1 stays on 51D instead of moving to 51B.
    ''' </summary>
    Public Function d_51D_AjusteAnualIsptNOM(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim lCONCEPTO As CLS_CONCEPTO

            lCONCEPTO = mCONCEPTOS("51D")

            If lCONCEPTO.Capturado = True Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If

            Else

            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIsptNOM : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Builds concept 52 from five contribution parts computed from SueldoIntegrado, the UMA_Diario
    ''' parameter and rates taken from dbPORCIMSS. Three parts scale with the full integrated salary
    ''' or its excess over 3 UMA. Two are capped at a whole multiple of UMA. A captured 52
    ''' short-circuits everything. When SueldoDiario is at or below SalarioMinimoDf, 52 becomes 0
    ''' and the parts are moved to PIMTP and PIMTPC instead.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim gCONCEPTO As CLS_CONCEPTO
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gPERIODO As CLS_PERIODO
        Dim gTARABAJADOR As CLS_TRABAJADORc


        Dim lUMA As Double
        Dim lUMA_2008 As Double


        Dim VI As Double    ' valores para cuota
        Dim VI_E As Double
        Dim VI_P As Double
        Dim VII_E As Double
        Dim VII_P As Double
        Dim VII As Double
        Dim VIII As Double
        Dim VIIIA As Double    ' valores para cuota
        Dim VIIIA_E As Double
        Dim VIIIA_P As Double
        Dim IX As Double        ' valores para cuota
        Dim XI As Double

        Dim lINCAPACIDAD As Double
        Dim lINCAPACIDADA As Double
        Dim lAUSENTISMO As Double
        Dim lAUSENTISMOA As Double
        Dim lCOPIA As Double
        Dim lCOPIAA As Double

        Dim lTOTAL As Double    ' Total de imss


        Dim lDIAS As Integer
        Dim lDEVA As Integer
        Dim lDEVRAC As Integer
        Dim lDEVI As Integer
        Dim lDEVS As Integer
        Dim lDEVE As Integer
        Dim lDESCA As Integer
        Dim fi_ As Date
        Dim ff_ As Date
        Dim i As Integer

        Dim lCONCEPTO2 As CLS_CONCEPTO
        Dim lINTEGRADO As Double
        Dim lSDI_UMA As Double

        Dim lENFERMEDAD_MG As Double
        Dim lINVALIDEZ As Double

        Dim lPORCIENTOIMSS() As Data.DataRow
        Dim DataR As Data.DataRow
        Dim PATRONAL_CPT As Double

        Dim PATRONAL_PDT As Double
        Dim PATRONAL_CRPT As Double
        Dim PATRONAL_IVT As Double

        Dim TRABAJADOR_CVT As Double
        Dim DIAS_INCAPACIDAD As Double
        Dim DIAS_AUSENTISMO As Double
        Dim DIAS_COPIA As Double


        Dim PATRONAL_IVT_EXCEDENTE As Double
        Dim TRABAJADOR_CVT_EXCEDENTE As Double


        Dim sucursal As String
        Dim vCOPIA As Integer
        Dim vCOPIA_C As Integer
        Dim PATRONAL_PDT_P As Double

        Dim lDIAST As Double

        Dim lPIMTP As Double
        Dim lPIMTPC As Double


        Try
            gCONCEPTO = mCONCEPTOS("52")
            gCONCEPTOS = mCONCEPTOS
            gPERIODO = mPERIODO
            gTARABAJADOR = mTRABAJADOR

            lUMA_2008 = gPARAMS02.UMA_Diario
            lUMA = gPARAMS02.UMA_Diario

            ' These day counts are Integers, so the concept totals are converted to whole numbers
            ' on assignment.
            lDIAS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total

            lDEVI = mCONCEPTOS("DVAC").Total
            lDEVS = mCONCEPTOS("DINCAP").Total
            lDEVE = mCONCEPTOS("DIASM").Total
            lDEVA = mCONCEPTOS("DIAST").Total
            lDESCA = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total

            sucursal = mTRABAJADOR.ClaveSucursal
            If mCONCEPTOS("50").Capturado = True Then
                lDIAST = gTARABAJADOR.DiasTrabajados - gCONCEPTOS("DVAC").Total - gCONCEPTOS("DPXP").Total
            Else
                lDIAST = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total + gCONCEPTOS("DPXP").Total - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo
            End If

            ' The capture check comes before any rate lookup. A captured 52 therefore leaves PIMTP
            ' and PIMTPC untouched.
            If gCONCEPTO.Capturado = True Then
                If gCONCEPTO.Cap1 <> 0 Then
                    gCONCEPTO.Total = gCONCEPTO.Cap1
                ElseIf gCONCEPTO.Cap2 <> 0 Then
                    gCONCEPTO.Total = gCONCEPTO.Cap2
                ElseIf gCONCEPTO.Cap3 <> 0 Then
                    gCONCEPTO.Total = gCONCEPTO.Cap3
                Else
                    gCONCEPTO.Total = 0
                End If

                Exit Function
            End If

            lPIMTP = (gCONCEPTOS("DVAC").Total * gCONCEPTOS("21").Total + gCONCEPTOS("30").Total) / 365

            lPIMTPC = (gCONCEPTOS("10").Total + gCONCEPTOS("19").Total + gCONCEPTOS("18").Total + gCONCEPTOS("17").Total + gCONCEPTOS("45").Total) / gTARABAJADOR.DiasTrabajados

            lINTEGRADO = gTARABAJADOR.SueldoIntegrado


            ' Rates come from the newest row dated on or before the period start. With no such
            ' row every rate stays 0 and all contributions come out 0.
            lPORCIENTOIMSS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & gPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")


            If lPORCIENTOIMSS.Length > 0 Then
                DataR = lPORCIENTOIMSS(0)

                ' Each missing (DBNull) rate becomes 0. vCOPIA and vCOPIA_C are Integers, so the
                ' UMA multipliers for the caps are whole numbers.
                PATRONAL_CPT = IIf(IsDBNull(DataR("cpt")) = False, DataR("cpt"), 0)
                PATRONAL_PDT = IIf(IsDBNull(DataR("pdt")) = False, DataR("pdt"), 0)
                PATRONAL_CRPT = IIf(IsDBNull(DataR("crpt")) = False, DataR("crpt"), 0)
                PATRONAL_IVT = IIf(IsDBNull(DataR("ivt")) = False, DataR("ivt"), 0)
                TRABAJADOR_CVT = IIf(IsDBNull(DataR("cvt")) = False, DataR("cvt"), 0)
                vCOPIA_C = IIf(IsDBNull(DataR("cvst")) = False, DataR("cvst"), 0)
                vCOPIA = IIf(IsDBNull(DataR("ivst")) = False, DataR("ivst"), 0)
            End If

            ' Example: integrated 500, UMA 100, cpt 1.1 and 15 days give (500 − 300) × 0.011 × 15
            ' = 33. A salary under 3 UMA would go negative and is clamped to 0.
            VI_E = (lINTEGRADO - (lUMA * 3)) * (PATRONAL_CPT / 100) * (lDIAS + lDEVI + lDEVS + lDEVE + lDEVA)
            If VI_E < 0 Then VI_E = 0

            ' Multiplies the full integrated salary by pdt% and crpt% over the same days, without
            ' DAUS or DIPE.
            VI_P = lINTEGRADO * (PATRONAL_PDT / 100) * (lDIAS + lDEVI + lDEVS + lDEVE + lDEVA)
            VII_P = lINTEGRADO * (PATRONAL_CRPT / 100) * (lDIAS + lDEVI + lDEVS + lDEVE + lDEVA)

            ' The salary is capped at ivst × UMA. Example: ivst 25 and UMA 100 give a cap of 2500,
            ' so an integrated 500 is used as is. These two capped parts also count the DAUS and
            ' DIPE days.
            If mTRABAJADOR.SueldoIntegrado >= (vCOPIA * lUMA) Then
                PATRONAL_PDT_P = (lUMA * vCOPIA) * (PATRONAL_IVT / 100) * (lDIAS + lDEVI + lDEVS + lDEVE + lDEVA + lDESCA)
            Else
                PATRONAL_PDT_P = (mTRABAJADOR.SueldoIntegrado) * (PATRONAL_IVT / 100) * (lDIAS + lDEVI + lDEVS + lDEVE + lDEVA + lDESCA)
            End If

            If mTRABAJADOR.SueldoIntegrado >= (vCOPIA_C * lUMA) Then
                VII = (lUMA * vCOPIA_C) * (TRABAJADOR_CVT / 100) * (lDIAS + lDEVI + lDEVS + lDEVE + lDEVA + lDESCA)
            Else
                VII = (mTRABAJADOR.SueldoIntegrado) * (TRABAJADOR_CVT / 100) * (lDIAS + lDEVI + lDEVS + lDEVE + lDEVA + lDESCA)
            End If


            ' Both branches assign the same sum, so the sucursal prefix does not change 52.
            If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                gCONCEPTO.Total = (VI_E + VI_P + VII_P + PATRONAL_PDT_P + VII)

            Else
                gCONCEPTO.Total = (VI_E + VI_P + VII_P + PATRONAL_PDT_P + VII)
            End If

            ' At or below SalarioMinimoDf, the four employer parts go to PIMTP and the capped cvt
            ' part goes to PIMTPC, while 52 becomes 0.
            If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                gCONCEPTO.Total = 0
                mCONCEPTOS("PIMTP").Total = (VI_E + VI_P + VII_P + PATRONAL_PDT_P)
                mCONCEPTOS("PIMTPC").Total = VII 'trabajador
            End If


        Catch ex As Exception
            MessageBox.Show("d_52_Imss : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 53 only takes captured values. The first nonzero Cap wins and returns at once. With
    ''' no nonzero Cap, or when not captured, 53 becomes 0.
    ''' </summary>
    Public Function d_53_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lDIAS As Double
        Dim lCONCEPTO As CLS_CONCEPTO

        Try
            gCONCEPTOS = mCONCEPTOS
            lDIAS = gCONCEPTOS("DVIG").Total + gCONCEPTOS("DVAC").Total + gCONCEPTOS("DPEND").Total + gCONCEPTOS("DICG").Total
            lDIAS = lDIAS - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo

            lCONCEPTO = mCONCEPTOS("53")

            If lCONCEPTO.Capturado = True Then

                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                    Exit Function
                End If

                If lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                    Exit Function
                End If

                If lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                    Exit Function

                End If

                lCONCEPTO.Total = 0

            Else
                lCONCEPTO.Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_53_ValesDespensa : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 53A takes the first nonzero Cap, or 0. When not captured, only company "01" gets
    ''' a computed value: 0 for a sucursal beginning "29", otherwise 0.25 per day. For any other
    ''' company, Total keeps whatever it held.
    ''' </summary>
    Public Function d_53A_DescuentoDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim lDIAS As Double
        Dim lCONCEPTO As CLS_CONCEPTO

        Try
            gCONCEPTOS = mCONCEPTOS
            ' Days are DVIG, DVAC and DICG, without DPEND, less the worker's incapacity and
            ' absence days. Example: 15 − 1 = 14 days gives 14 × 0.25 = 3.5.
            lDIAS = gCONCEPTOS("DVIG").Total + gCONCEPTOS("DVAC").Total + gCONCEPTOS("DICG").Total

            lDIAS = lDIAS - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo

            lCONCEPTO = mCONCEPTOS("53A")

            If lCONCEPTO.Capturado = True Then

                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                    Exit Function
                End If

                If lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                    Exit Function
                End If

                If lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                    Exit Function

                End If

                lCONCEPTO.Total = 0

                Exit Function
            Else

                If mTRABAJADOR.ClaveCompania.Trim = "01" Then

                    If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                        lCONCEPTO.Total = 0
                    Else
                        lCONCEPTO.Total = lDIAS * 0.25
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_53A_DescuentoDespensa : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 54 and 54A, normally both from 42. A captured 54 with a nonzero Cap1 sets both to Cap1.
    ''' A captured 54 with Cap1 zero changes neither. Because of the ElseIf, 54A's capture is
    ''' considered only when 54 is not captured, and then 54 still takes 42.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            gCONCEPTOS = mCONCEPTOS

            If gCONCEPTOS("54").Capturado = True Then

                If gCONCEPTOS("54").Cap1 <> 0 Then
                    gCONCEPTOS("54").Total = gCONCEPTOS("54").Cap1
                    gCONCEPTOS("54A").Total = gCONCEPTOS("54").Cap1
                End If

            ElseIf gCONCEPTOS("54A").Capturado = True Then

                If gCONCEPTOS("54A").Cap1 <> 0 Then
                    gCONCEPTOS("54").Total = gCONCEPTOS("42").Total
                    gCONCEPTOS("54A").Total = gCONCEPTOS("54A").Cap1
                End If

            Else
                gCONCEPTOS("54").Total = gCONCEPTOS("42").Total
                gCONCEPTOS("54A").Total = gCONCEPTOS("42").Total

            End If


        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 54B is touched: it becomes Cap1, or 0 when Cap1 is zero, and Cap2 and Cap3
    ''' are not read. An uncaptured 54B keeps its Total.
    ''' </summary>
    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            If mCONCEPTOS("54B").Capturado = True Then

                If mCONCEPTOS("54B").Cap1 <> 0 Then
                    mCONCEPTOS("54B").Total = mCONCEPTOS("54B").Cap1
                Else
                    mCONCEPTOS("54B").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " + ex.Message)
        End Try

    End Function

End Class
