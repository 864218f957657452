' Computes payroll concepts for one worker and period by reading and writing entries of a concept
' collection keyed by string codes, where each entry carries captured values Cap1 to Cap3, a Total
' and, for some, Exento and Gravado. Captured values override calculated ones, and the first
' nonzero of Cap1, Cap2 and Cap3 usually wins. Perception routines add their taxed amounts into
' PGR1, which the tax routines then read as the taxable base, so perceptions must run before
' d_51_ISPT_SegunTabla or d_51_ISPT_. The 51B routines overwrite 51B, and d_51x_REGLAMENTO_86_ can
' clear 51, 51A, IMP1 and CRED, so their order decides which values survive. None of the functions
' returns a value: their whole effect is these writes, and any exception is shown in a message box
' with earlier writes left in place.
Partial Public Class CLS_GARDARIO
    Implements I_FORMULARIO


    ' Liquidacion Anual
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' A captured 43A takes the first nonzero of Cap1, Cap2 and Cap3, and becomes 0 when
            ' all three are zero.
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("43A")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else : mCONCEPTO.Total = 0
                End If
            Else

                'Total del Fondo de ahorro del trabajdor
                'El fondo de ahorro de la empresa  es el total del fondo de ahorro mas rendimiento, menos el Total del ajuste anual fondo de ahorro trabajador
                mCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If


        Catch ex As Exception
            ' The message only reports the error: a Total assigned before the failure stays in the
            ' collection.
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function

    ' Vales despensa
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOS_LOC As CLS_COLLECTION_CONCEPTOS

            Dim mCOLUMNAS As Integer

            Dim mSMG As Double
            Dim mLIMITADOR As Double

            Dim mVALE As Double
            Dim mFACTOR_MULTIPLICADOR As Double

            Dim mBASE As Double

            Dim mEXENTO As Double

            Dim mPERIODO_LOC As CLS_PERIODO
            Dim mTRABAJADOR_LOC As CLS_TRABAJADORc

            mPERIODO_LOC = mPERIODO
            mTRABAJADOR_LOC = mTRABAJADOR
            mCONCEPTOS_LOC = mCONCEPTOS

            ' The day count adds the DVIG, DVAC and 02 totals into an Integer, so VB rounds the
            ' sum to the nearest whole number, with ties going to even (14.5 becomes 14).
            mCOLUMNAS = mCONCEPTOS_LOC.Item("DVIG").Total + mCONCEPTOS_LOC.Item("DVAC").Total + mCONCEPTOS_LOC.Item("02").Total

            ' The ceiling is the minimum wage times 15.2, rounded to whole units. For example, a
            ' minimum wage of 100 gives 1520.
            mSMG = GetSalarioMinimo_(mTRABAJADOR_LOC, mPERIODO_LOC)
            mLIMITADOR = mSMG * 15.2
            mLIMITADOR = Math.Round(mLIMITADOR, 0)

            Dim mCONCEPTO As CLS_CONCEPTO

            ' A captured voucher uses Cap1 only, but it still goes through the ceiling and
            ' rounding below.
            If mCONCEPTOS_LOC.Item("45").Capturado Then
                mVALE = mCONCEPTOS_LOC.Item("45").Cap1
            Else
                ' A trimmed TipoTrabajador that starts with "S" selects ValesDespensaSp. Any other
                ' value, including an empty one, selects ValesDespensaCp.
                If Mid(mTRABAJADOR_LOC.TipoTrabajador.Trim, 1, 1) = "S" Then mFACTOR_MULTIPLICADOR = gPARAMS02.ValesDespensaSp Else mFACTOR_MULTIPLICADOR = gPARAMS02.ValesDespensaCp
                ' For example, a daily salary of 200 over 15 days with a factor of 0.1 gives a
                ' voucher of 300.
                mVALE = mTRABAJADOR_LOC.SueldoDiario * mCOLUMNAS * mFACTOR_MULTIPLICADOR
            End If

            ' The ceiling applies to both calculated and captured amounts.
            If mVALE > mLIMITADOR Then mVALE = mLIMITADOR

            'Cuando el resultado es superior a (,50), se redondea al siguiente peso 
            If mVALE - System.Convert.ToDouble(Decimal.Truncate(System.Convert.ToDecimal(mVALE))) > 0.5 Then
                mVALE = Decimal.Truncate(System.Convert.ToDecimal(mVALE)) + 1
            Else : mVALE = Decimal.Truncate(System.Convert.ToDecimal(mVALE))
            End If


            mCONCEPTOS_LOC.Item("45").Total = mVALE
            ' The exempt limit is the minimum wage times the days, and the exempt part is the
            ' smaller of the voucher and that limit. For example, a minimum wage of 100 over 15
            ' days gives a limit of 1500, so a voucher of 1520 is 1500 exempt and 20 taxed.
            mBASE = mSMG * mCOLUMNAS
            mEXENTO = IIf(mCONCEPTOS_LOC.Item("45").Total <= mBASE, mCONCEPTOS_LOC.Item("45").Total, mBASE)

            mCONCEPTOS_LOC.Item("EX49").Total = mEXENTO
            ' EXEN and PGR1 are increased rather than assigned, so this routine must run once per
            ' calculation, before the tax routines read PGR1.
            mCONCEPTOS_LOC.Item("EXEN").Total += mCONCEPTOS_LOC.Item("EX49").Total
            mCONCEPTOS_LOC.Item("PGR1").Total += mCONCEPTOS_LOC.Item("45").Total - mCONCEPTOS_LOC.Item("EX49").Total

            mCONCEPTOS_LOC.Item("45").Exento = mEXENTO
            mCONCEPTOS_LOC.Item("45").Gravado = mCONCEPTOS_LOC.Item("45").Total - mCONCEPTOS_LOC.Item("45").Exento

        Catch ex As Exception
            ' The message identifies the worker by Clave.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ' calculo del --> 46 SUBSIDIO POR INCAP.
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc

            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR

            'Acepta importe y /o dias capturados
            If mCON.Item("46").Cap1 <> 0 Then
                mCON.Item("46").Total = mTRAB.SueldoDiario * 0.4 * mCON.Item("46").Cap1
            ElseIf mCON.Item("46").Cap2 <> 0 Then
                mCON.Item("46").Total = mCON.Item("46").Cap2
            ElseIf mCON.Item("46").Cap3 <> 0 Then
                mCON.Item("46").Total = mCON.Item("46").Cap3
            End If

            ' The whole amount is taxed: Exento is 0, so Gravado equals Total.
            mCON.Item("PGR1").Total += mCON.Item("46").Total

            mCON.Item("46").Exento = 0
            mCON.Item("46").Gravado = mCON.Item("46").Total - mCON.Item("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIAS As Double

            Dim mCON As CLS_COLLECTION_CONCEPTOS

            mCON = mCONCEPTOS

            'Accepta importe y /o dias capturados
            If mCON.Item("50").Cap1 <> 0 Then mCON.Item("50").Total = mCON.Item("50").Cap1 _
            Else If mCON.Item("50").Cap2 <> 0 Then mCON.Item("50").Total = mCON.Item("50").Cap2 _
            Else If mCON.Item("50").Cap3 <> 0 Then mCON.Item("50").Total = mCON.Item("50").Cap3

            mCON.Item("PGR1").Total += mCON.Item("50").Total

            mCON.Item("50").Exento = 0
            mCON.Item("50").Gravado = mCON.Item("50").Total - mCON.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function



    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS As Integer
        Dim mPTU, mTOTAL As Double
        Dim mBASE_ISPT As Double
        Dim mISERADO_PEU As Double
        Dim mISERADO_BASE_PTU As Double
        Dim mITERACION_PTU As Double

        Dim mISPT_SUELDO As Double
        Dim mISPT_PTU As Double
        Dim mITERACION As Double

        Dim mBASE_FACTOR As Double
        Dim mFACTOR_DIFERENCIAL As Double

        Dim mIMPUESTO As New CLS_IMPUESTOS
        Dim mIMPUESTO_ITERACION As New CLS_IMPUESTOS
        Dim mIMPUESTO_ADICIONAL As New CLS_IMPUESTOS

        Try
            mCON = mCONCEPTOS
            ' The days come from the calendar month of the period start, for example 29 for a
            ' February in a leap year. The monthly base is the daily salary times those days.
            mDIAS = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            mBASE_ISPT = mTRABAJADOR.SueldoDiario * mDIAS

            ' The tax on the ordinary monthly salary alone is the reference for the incremental
            ' calculation below.
            mIMPUESTO.CalculoReglamento113_(mBASE_ISPT)

            '86 PTU
            If mCON.Item("31").Reglamento = 86 Then
                mPTU = mCON.Item("31").Total - mCON.Item("EX31").Total

                ' The taxed PTU, which is 31 minus its exempt EX31, is spread to a monthly share:
                ' divided by 365, times 30.4. For example, 3650 gives 304.
                mISERADO_PEU = (mPTU / 365) * 30.4
                mISERADO_BASE_PTU = mBASE_ISPT + mISERADO_PEU

                mIMPUESTO_ITERACION.CalculoReglamento113_(mISERADO_BASE_PTU)

                ' The extra tax caused by adding that share to the monthly salary.
                mISPT_PTU = mIMPUESTO_ITERACION.ISPT - mIMPUESTO.ISPT

                ' The ratio of extra tax to share is applied to the whole taxed PTU. For example,
                ' 60 of extra tax over a share of 304 gives about 0.197, so a PTU of 3650 gives
                ' about 720. A zero share gives 0 and avoids a division by zero.
                If mISERADO_PEU <> 0 Then
                    mFACTOR_DIFERENCIAL = mISPT_PTU / mISERADO_PEU
                    mTOTAL = mPTU * mFACTOR_DIFERENCIAL
                Else : mTOTAL = 0
                End If
            Else
                mTOTAL = 0
            End If
            ' This overwrites 51B, which d_51x_REGLAMENTO_86_ and d_51B_AJUSTE_ISPT_ also write,
            ' so the routine that runs last decides the value.
            mCON.Item("51B").Total = mTOTAL


        Catch ex As Exception
            MessageBox.Show("CLS_GARDARIO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ' calculo ispt
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mIMPUESTO As Double
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mISR As Double
        Dim mBASE_ISR As Double
        Dim mPER As CLS_PERIODO
        Dim mTRA As CLS_TRABAJADORc
        Dim mSUBSIDIO As Double

        Try

            mTRA = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO

            ' The taxable base is the PGR1 accumulated by the perception routines that ran
            ' earlier.
            mBASE_ISR = mCONCEPTOS.Item("PGR1").Total
            mIMPUESTO = 0
            mSUBSIDIO = 0

            ' A base of zero or less skips both table lookups, leaving tax and subsidy at 0.
            If mBASE_ISR > 0 Then
                mIMPUESTO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE_ISR)
                mSUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE_ISR)
            End If

            'NO aplica subsidio al empleo cuando el trabajador laboro dos salarios y determino aguinaldos y otros.
            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then mSUBSIDIO = 0

            mCONCEPTOS.Item("IMP1").Total = mIMPUESTO
            mCONCEPTOS.Item("CRED").Total = mSUBSIDIO

            ' The net amount is IMP1 minus CRED. A positive net goes to 51, and a negative net
            ' goes to 51A with its sign kept: for example, a tax of 500 and a credit of 700 give
            ' -200 in 51A. A net of exactly zero leaves 51 and 51A untouched.
            mISR = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

            If mISR > 0 Then
                mCONCEPTOS.Item("51").Total = mISR
                mCONCEPTOS.Item("51A").Total = 0
            ElseIf mISR < 0 Then
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = mISR
            End If

            ' A captured 51 clears 51A and takes the first nonzero capture. When all captures are
            ' zero, 51 keeps its calculated value.
            If mCONCEPTOS.Item("51").Capturado Then
                mCONCEPTOS.Item("51A").Total = 0
                If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                End If
            End If

            ' This check runs after the 51 check, so when both concepts are captured, 51A wins and
            ' 51 ends at 0.
            If mCONCEPTOS.Item("51A").Capturado Then
                mCONCEPTOS.Item("51").Total = 0
                If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mCON_ACUMULADO As CLS_COLLECTION_CONCEPTOS

        Dim mIMPUESTO As Double
        Dim mINGRESO_GRAVADO As Double
        Dim mCUOTA As Double
        Dim mDIAS As Double

        Dim mSUBSIDIO_, mCUOTA_FIJA_, mLIMITE_INFERIOR_ As Double
        Dim mTABLA_TRABAJO As DataTable
        Dim mExcedente As Double

        Dim mISR_SUELDO_MES As Double
        Dim mISR_SUELDO_ACUMULADO As Double
        Dim mISR As Double

        Dim mISR_TABLA_113 As CLS_TABLAS_IMPUESTOS
        Dim mISR_TABLA_114 As CLS_TABLAS_IMPUESTOS
        Dim mISR_TABLA_115 As CLS_TABLAS_IMPUESTOS

        Dim mPERIODO_LOC As CLS_PERIODO
        Dim mTRABAJADOR_LOC As CLS_TRABAJADORc

        Try
            mTRABAJADOR_LOC = mTRABAJADOR

            mCON = mCONCEPTOS
            mPERIODO_LOC = mPERIODO
            mCON_ACUMULADO = mANUALES

            ' The period's days are the sum of the DVIG, DVAC and DPEND totals.
            mDIAS = mCON.Item("DVIG").Total + mCON.Item("DVAC").Total + mCON.Item("DPEND").Total

            ' Despite its name, this value holds the days already accumulated this month, taken
            ' from the annual collection's monthly accumulators.
            mISR_SUELDO_MES = mCON_ACUMULADO.Item("DVIG").AcumuladoMensual + mCON_ACUMULADO.Item("DPEND").AcumuladoMensual + mCON_ACUMULADO.Item("DVAC").AcumuladoMensual

            'Si el concepto se calculo con dias trabajados
            If mPERIODO_LOC.IsMesInicio Then
                ' For the first period of the month, taxed income is projected to a month. For
                ' example, 3000 over 15 days gives 3000/15*30.4166 = 6083.32. With no days the
                ' income is 0.
                If mDIAS > 0 Then
                    mINGRESO_GRAVADO = (mCON.Item("PGR1").Total / mDIAS) * 30.4166
                Else
                    mINGRESO_GRAVADO = 0
                End If
            Else
                ' For later periods, this period's PGR1 and the month-to-date PGR1 are divided by
                ' all the month's days. For example, 3000 now over 15 days plus 3000 earlier over
                ' 15 days gives 6000/30*30.4166 = 6083.32.
                mINGRESO_GRAVADO = mCON.Item("PGR1").Total + mCON_ACUMULADO.Item("PGR1").AcumuladoMensual
                If mDIAS + mISR_SUELDO_MES <> 0 Then
                    mINGRESO_GRAVADO = mINGRESO_GRAVADO / (mDIAS + mISR_SUELDO_MES)
                    mINGRESO_GRAVADO *= 30.4166
                Else
                    mINGRESO_GRAVADO = 0
                End If
            End If

            ' A captured PGR1 replaces the PGR1 Total and reprojects income from the current days
            ' alone, even when the period is not the first of the month.
            If mCON.Item("PGR1").Cap1 <> 0 Then
                mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                mINGRESO_GRAVADO = (mCON.Item("PGR1").Total / mDIAS) * 30.4166
            ElseIf mCON.Item("PGR1").Cap2 <> 0 Then
                mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap2
                mINGRESO_GRAVADO = (mCON.Item("PGR1").Total / mDIAS) * 30.4166
            ElseIf mCON.Item("PGR1").Cap3 <> 0 Then
                mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap3
                mINGRESO_GRAVADO = (mCON.Item("PGR1").Total / mDIAS) * 30.4166
            End If

            ' The monthly income selects the table rows: the 113 row supplies the tax terms, and
            ' the 115 row supplies the credit fixed amount.
            mISR_TABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mINGRESO_GRAVADO)
            mISR_TABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mINGRESO_GRAVADO)
            mISR_TABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mINGRESO_GRAVADO)

            mLIMITE_INFERIOR_ = mISR_TABLA_113.LimiteInferior
            mCUOTA_FIJA_ = mISR_TABLA_113.CuotaFija
            mExcedente = (mISR_TABLA_113.Excedente / 100)

            'Calculo normal
            mIMPUESTO = ((mINGRESO_GRAVADO - mLIMITE_INFERIOR_) * mExcedente) + mCUOTA_FIJA_
            ' The monthly tax is scaled to days. The first period takes its own share:
            ' 408.33/30.4166*15 = 201.37. Later periods take the tax for all month-to-date days
            ' minus the IMP1 already accumulated this month, so each period pays the difference.
            If mPERIODO_LOC.IsMesInicio Then
                mCON.Item("IMP1").Total = (mIMPUESTO / 30.4166) * mDIAS
            Else
                mCON.Item("IMP1").Total = (mIMPUESTO / 30.4166) * (mDIAS + mISR_SUELDO_MES) - mCON_ACUMULADO.Item("IMP1").AcumuladoMensual
            End If

            ' A captured IMP1 replaces the calculated tax with its first nonzero capture.
            If mCON.Item("IMP1").Capturado Then
                If mCON.Item("IMP1").Cap1 <> 0 Then
                    mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
                ElseIf mCON.Item("IMP1").Cap2 <> 0 Then
                    mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap2
                ElseIf mCON.Item("IMP1").Cap3 <> 0 Then
                    mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap3
                End If
            End If

            ' SUBS and SUBN are reset on every run.
            mCON.Item("SUBS").Total = 0
            mCON.Item("SUBN").Total = 0

            mCUOTA = mISR_TABLA_115.CuotaFija

            'Calculo de credito al salario
            If mPERIODO_LOC.IsMesInicio Then
                ' The credit is scaled to days and discounted by month-to-date CRED in the same
                ' way as the tax.
                mCON.Item("CRED").Total = (mCUOTA / 30.4166) * mDIAS
            Else
                mCON.Item("CRED").Total = (mCUOTA / 30.4166) * (mDIAS + mISR_SUELDO_MES) - mCON_ACUMULADO.Item("CRED").AcumuladoMensual
            End If

            'Accepta importe y/o dias capturados
            If mCON.Item("CRED").Cap1 <> 0 Then
                mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
            ElseIf mCON.Item("CRED").Cap2 <> 0 Then
                mCON.Item("CRED").Total = mCON.Item("CRED").Cap2
            ElseIf mCON.Item("CRED").Cap3 <> 0 Then
                mCON.Item("CRED").Total = mCON.Item("CRED").Cap3
            End If

            ' Here a net of zero falls into the Else branch, so both 51 and 51A end at 0.
            mISR = mCON.Item("IMP1").Total - mCON.Item("CRED").Total

            If mISR > 0 Then
                mCON.Item("51").Total = mISR
                mCON.Item("51A").Total = 0
            Else
                mCON.Item("51").Total = 0
                mCON.Item("51A").Total = mISR
            End If

            ' A captured 51 overrides the calculated amount but, unlike d_51_ISPT_SegunTabla, does
            ' not clear 51A.
            If mCON.Item("51").Capturado Then
                If mCON.Item("51").Cap1 <> 0 Then
                    mCON.Item("51").Total = mCON.Item("51").Cap1
                ElseIf mCON.Item("51").Cap2 <> 0 Then
                    mCON.Item("51").Total = mCON.Item("51").Cap2
                ElseIf mCON.Item("51").Cap3 <> 0 Then
                    mCON.Item("51").Total = mCON.Item("51").Cap3
                End If
            End If

            ' Nonzero 51A captures apply with no check of Capturado, independently of 51, so both
            ' concepts can end up nonzero.
            If mCON.Item("51A").Cap1 <> 0 Then
                mCON.Item("51A").Total = mCON.Item("51A").Cap1
            ElseIf mCON.Item("51A").Cap2 <> 0 Then
                mCON.Item("51A").Total = mCON.Item("51A").Cap2
            ElseIf mCON.Item("51A").Cap3 <> 0 Then
                mCON.Item("51A").Total = mCON.Item("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR_LOC.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '51B
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS As Integer
        Dim mSUELDO_MENSUAL As Double
        Dim mFERIADO, mAGUINALDO, mPTU As Double
        Dim mBASE_ISPT, mTOTAL, mTOTAL_PTU, mTOTAL_FERIADO, mTOTAL_SUELDO As Double

        Dim mTOTAL_AGUINALDO As Double

        Dim mISERADO_FERIADO, mISERADO_BASE_PTU, mISERADO_BASE_FERIADO, mISERADO_BASE_SUELDO As Double
        Dim mITERACION_FERIADO As Double


        Dim mISERADO_AGUINALDO, mITERACION_AGUINALDO, mBASE_AGUINALDO_SUELDO As Double


        Dim mISPT_SUELDO, mISPT_COMPARATIVO As Double
        Dim mITERACION, mISPT_PTU_FERIADO As Double

        Dim mBASE_FACTOR, mFACTOR_DIFERENCIAL As Double

        Dim mIMPUESTO As New CLS_IMPUESTOS
        Dim mIMPUESTO_ITERACION As New CLS_IMPUESTOS
        Dim mIMPUESTO_ADICIONAL As New CLS_IMPUESTOS

        Try
            mCON = mCONCEPTOS
            ' This rule uses a fixed 30 days, unlike the PTU variant, which uses calendar days.
            mDIAS = 30
            mBASE_ISPT = mTRABAJADOR.SueldoDiario * mDIAS
            mIMPUESTO.CalculoReglamento113_(mBASE_ISPT)

            '86
            If mCONCEPTOS.Item("30").Reglamento = 86 Then
                ' A captured 51B, checked first, or else a captured 51D supplies the concept 30
                ' portion directly from Cap1, with no calculation.
                If mCON.Item("51B").Capturado Then
                    mTOTAL = mCON.Item("51B").Cap1
                ElseIf mCON.Item("51D").Capturado Then
                    mTOTAL = mCON.Item("51D").Cap1
                Else
                    ' The taxed part of 30 (minus EX30) is spread to a 30-day share. For example,
                    ' 36,500/365*30 = 3000. The extra tax from adding that share, divided by the
                    ' share, gives a rate that is applied to the whole taxed amount.
                    mSUELDO_MENSUAL = mCON.Item("30").Total - mCON.Item("EX30").Total
                    mISERADO_FERIADO = (mSUELDO_MENSUAL / 365) * mDIAS
                    mISERADO_BASE_FERIADO = mBASE_ISPT + mISERADO_FERIADO

                    mIMPUESTO_ITERACION.CalculoReglamento113_(mISERADO_BASE_FERIADO)

                    mISPT_SUELDO = mIMPUESTO_ITERACION.ISPT - mIMPUESTO.ISPT

                    If mISERADO_FERIADO <> 0 Then
                        mFACTOR_DIFERENCIAL = mISPT_SUELDO / mISERADO_FERIADO
                        mTOTAL = mSUELDO_MENSUAL * mFACTOR_DIFERENCIAL
                    Else
                        mTOTAL = 0
                    End If
                End If
            Else
                mTOTAL = 0
            End If


            'Aguinaldo
            If mCONCEPTOS.Item("21").Reglamento = 86 Then
                ' The aguinaldo (concept 21 minus EX21) goes through the same incremental
                ' calculation with its own tax instance, and it is calculated even when the 30
                ' portion came from a capture.
                mSUELDO_MENSUAL = mCON.Item("21").Total - mCON.Item("EX21").Total

                mISERADO_AGUINALDO = (mSUELDO_MENSUAL / 365) * mDIAS
                mBASE_AGUINALDO_SUELDO = mBASE_ISPT + mISERADO_AGUINALDO

                mIMPUESTO_ADICIONAL.CalculoReglamento113_(mBASE_AGUINALDO_SUELDO)

                mISPT_SUELDO = mIMPUESTO_ADICIONAL.ISPT - mIMPUESTO.ISPT

                If mISERADO_AGUINALDO <> 0 Then
                    mFACTOR_DIFERENCIAL = mISPT_SUELDO / mISERADO_AGUINALDO
                    mTOTAL_AGUINALDO = mSUELDO_MENSUAL * mFACTOR_DIFERENCIAL
                Else
                    mTOTAL_AGUINALDO = 0
                End If
            Else
                mTOTAL_AGUINALDO = 0
            End If

            ' 51B is assigned as the sum of both portions, replacing any earlier 51B.
            mCON.Item("51B").Total = mTOTAL + mTOTAL_AGUINALDO

            ' In a period flagged IsEspecial but not IsEspecial2, the regular tax concepts are
            ' cleared. This must run after the ISPT routines, or they would write those concepts
            ' again.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCON.Item("51A").Total = 0
                mCON.Item("51").Total = 0
                mCON.Item("IMP1").Total = 0
                mCON.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_GARDARIO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    '51x
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS As Integer
        Dim mSUELDO, mIMPUESTO, mSUELDO_BASE, mTOTAL_IMPUESTO As Double

        Dim mFACTOR As Double = 0
        Dim mIMPORTE As Double

        Dim mCALC_ISPT As New CLS_IMPUESTOS


        Try
            mCON = mCONCEPTOS
            ' The monthly salary uses the calendar days of the month in which the period starts.
            mDIAS = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            mSUELDO_BASE = mTRABAJADOR.SueldoDiario * mDIAS

            ' A salary of zero or less skips the calculation, which avoids dividing by zero and
            ' leaves 51C untouched.
            If mSUELDO_BASE > 0 Then
                mCALC_ISPT.CalculoReglamento113_(mSUELDO_BASE)
                ' The effective rate is the monthly tax divided by the monthly salary, applied to
                ' PGR3. For example, a tax of 900 on 9000 gives 0.1, so a PGR3 of 2000 gives 200.
                mFACTOR = mCALC_ISPT.ISPT / mSUELDO_BASE
                mSUELDO = mCON.Item("PGR3").Total
                mTOTAL_IMPUESTO = mSUELDO * mFACTOR
                ' d_51C_AJUSTE_CREDITO_ adds balance installments onto this 51C Total when 51C is
                ' not captured.
                mCON.Item("51C").Total = mTOTAL_IMPUESTO
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_GARDARIO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ' calculo de 51D
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51D")

            If mCONCEPTO.Capturado Then
                ' A captured 51D takes Cap1 when Cap3 is zero, and the fixed 0.01 otherwise. An
                ' uncaptured 51D is left unchanged. d_51x_REGLAMENTO_86_ also reads 51D's Cap1.
                If mCONCEPTO.Cap3 = 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    mCONCEPTO.Total = 0.01
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try
            mCON = mCONCEPTOS

            'Accepta importe y /o dias capturados
            If mCON.Item("51B").Cap1 <> 0 Then mCON.Item("51B").Total = mCON.Item("51B").Cap1 _
            Else _
                If mCON.Item("51B").Cap2 <> 0 Then mCON.Item("51B").Total = (mCON.Item("51B").Cap2) _
                Else _
                If mCON.Item("51B").Cap3 <> 0 Then mCON.Item("51B").Total = (mCON.Item("51B").Cap3)

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try

            ' When 51C is captured, only Cap1 is used, and a zero Cap1 gives 0.
            If mCONCEPTOS.Item("51C").Capturado Then
                'Accepta importe y /o dias capturados
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else : mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    ' Every balance record for 51C adds to the existing 51C Total. When there are
                    ' several records, the 51C Saldo ends with the last record's remainder.
                    For Each mSA As CLS_SALDOS In mSALDOS
                        If mSA.ClaveConcepto = "51C" Then
                            ' When the balance exceeds the installment, the installment is charged
                            ' and the rest stays as Saldo. Otherwise the remaining balance is
                            ' charged and Saldo becomes 0. For example, a Saldo of 500 with a
                            ' Descuento of 200 charges 200 and leaves 300, while a Saldo of 150
                            ' with a Descuento of 200 charges 150 and leaves 0.
                            Dim mSaldo As Double = mSA.Saldo - mSA.Descuento
                            Dim mCON As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
                            mCON.Total += IIf(mSaldo > 0, mSA.Descuento, mSA.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(mSaldo > 0, mSaldo, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

End Class
