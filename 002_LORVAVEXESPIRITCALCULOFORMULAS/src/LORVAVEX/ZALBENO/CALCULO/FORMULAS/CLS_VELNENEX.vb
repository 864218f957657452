' Computes per-worker amounts for keyed concepts in a CLS_COLLECTION_CONCEPTOS. Each method writes
' Total, Exento, Gravado or Saldo straight onto the shared concept objects, so later calculations
' read earlier results. Most methods first honour manual captures: the first nonzero of Cap1,
' Cap2, Cap3 wins. Otherwise the amount comes from worker, period, accumulated and gPARAMS02 data.
' Order matters: p_50 adds into PGR1, which the tax methods read, and d_51x_REGLAMENTO_86_ can
' zero their results. Every method catches any exception, shows it in a message box and continues,
' keeping whatever it had already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the concept is captured, Total is the first nonzero capture. Otherwise it is the yearly
    ''' accumulation of 54A minus half that of 71: 1000 and 400 give 1000 - 200 = 800. The whole
    ''' amount is exempt, so Gravado always ends at zero. The exempt amount is added to EX44 rather
    ''' than assigned, so a second call for the same worker counts it twice.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS.Item("44A")

            ' A captured concept whose three captures are all zero gets a Total of zero rather
            ' than falling back to the computed amount.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Total = mANUALES("54A").AcumuladoAnual - (mANUALES("71").AcumuladoAnual / 2)

            End If

            mCONCEPTO.Exento = mCONCEPTO.Total
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento


            Dim mCONCEPTOeX As CLS_CONCEPTO
            mCONCEPTOeX = mCONCEPTOS("EX44")
            mCONCEPTOeX.Total = mCONCEPTOeX.Total + mCONCEPTO.Exento

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' The amount is the per-day voucher parameter times the days in DVIG, DVAC, DPEND and DPXP,
    ''' capped at 15.2 times the daily reference value and then rounded. The exempt part is the
    ''' daily reference value times the same days, limited to the total. Results go to 45 and are
    ''' mirrored to 49, and EX49 holds the exemption.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
            Dim mDIARIO, mEXENTO, mTOTAL, mVALES, mTOPE As Double
            mPERIODO = mPERIODO
            mTRABAJADOR = mTRABAJADOR
            mCOLECCION = mCONCEPTOS

            mDIARIO = mCOLECCION("DVIG").Total + mCOLECCION("DVAC").Total + mCOLECCION("DPEND").Total + mCOLECCION("DPXP").Total
            ' The daily reference is UMA_Diario when Aplica_Uma is exactly "SI", otherwise
            ' SalarioMinimoDf. It drives both the cap and the exemption: a reference of 100 gives
            ' a cap of 1520 after rounding to whole units.
            mEXENTO = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mTOPE = mEXENTO * 15.2
            mTOPE = Math.Round(mTOPE, 0)

            Dim mTOTAL2 As Double
            If mCOLECCION("45").Capturado Then
                If mCOLECCION("45").Cap1 <> 0 Then
                    mTOTAL2 = mCOLECCION("45").Cap1
                ElseIf mCOLECCION("45").Cap2 <> 0 Then
                    mTOTAL2 = mCOLECCION("45").Cap2
                ElseIf mCOLECCION("45").Cap3 <> 0 Then
                    mTOTAL2 = mCOLECCION("45").Cap3
                Else
                    mTOTAL2 = 0
                End If
            Else

                ' Only the first character of the trimmed worker type is tested. A leading "S"
                ' picks ValesDespensaSc and anything else ValesDespensaCc; an empty type yields an
                ' empty string from Mid and also takes the Cc branch.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mVALES = gPARAMS02.ValesDespensaSc
                Else
                    mVALES = gPARAMS02.ValesDespensaCc
                End If


                mTOTAL2 = mVALES * mDIARIO

                ' The cap applies only to the computed amount; a captured value is not limited.
                ' Example: 120 per day over 15 days is 1800, cut to a cap of 1520.
                If mTOTAL2 > mTOPE Then
                    mTOTAL2 = mTOPE
                End If

            End If

            ' Rounds to whole units: a fraction above one half goes up and exactly one half goes
            ' down, so 1520.5 stays 1520 and 1520.6 becomes 1521. Truncate works toward zero, so a
            ' negative amount is simply truncated.
            If mTOTAL2 - Decimal.Truncate(mTOTAL2) > 0.5 Then
                mTOTAL2 = Decimal.Truncate(mTOTAL2) + 1
            Else
                mTOTAL2 = Decimal.Truncate(mTOTAL2)
            End If

            mCONCEPTOS("45").Total = mTOTAL2
            mCONCEPTOS("49").Total = mTOTAL2


            ' The exemption is the daily reference times the days, then limited to the rounded
            ' total. With a reference of 100 and 15 days, 1500 against a total of 1520 gives 1500
            ' exempt and 20 taxable.
            mEXENTO = mEXENTO * mDIARIO

            mEXENTO = IIf(mCONCEPTOS("45").Total <= mEXENTO, mCONCEPTOS("45").Total, mEXENTO)

            mCONCEPTOS("EX49").Total = mEXENTO

            mCONCEPTOS("45").Exento = mEXENTO
            ' Unlike 49, whose taxable part is recomputed outright, the taxable part of 45 is
            ' added to whatever Gravado already held.
            mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Gravado + (mCONCEPTOS("45").Total - mCONCEPTOS("EX49").Total)

            mCONCEPTOS("49").Exento = mEXENTO
            mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Runs only when the Subsidio_Incap parameter is nonzero. Cap1 is multiplied by 40 percent of
    ''' SueldoDiario (500 daily and Cap1 of 3 give 600), Cap2 by the full SueldoDiario, and Cap3 is
    ''' taken as a direct amount. With all three at zero, Total keeps its prior value. A parameter
    ''' of 1 makes the whole Total taxable; any other nonzero value makes it all exempt.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
            mCOLECCION = mCONCEPTOS

            mTRABAJADOR = mTRABAJADOR



            If gPARAMS02.Subsidio_Incap <> 0 Then


                If mCOLECCION("46").Cap1 <> 0 Then
                    mCOLECCION("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * mCOLECCION("46").Cap1
                ElseIf mCOLECCION("46").Cap2 <> 0 Then
                    mCOLECCION("46").Total = mTRABAJADOR.SueldoDiario * mCOLECCION("46").Cap2
                ElseIf mCOLECCION("46").Cap3 <> 0 Then
                    mCOLECCION("46").Total = mCOLECCION("46").Cap3
                End If

                mCOLECCION("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCOLECCION("46").Total)
                mCOLECCION("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCOLECCION("46").Total, 0)

            End If


        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Takes the first nonzero capture as Total; with all captures zero, Total stays as it was. It
    ''' then adds Total onto PGR1, so the tax methods that read PGR1 include it only if they run
    ''' afterwards, and a second call adds it twice. The whole amount is marked taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS

            mCOLECCION = mCONCEPTOS

            If mCOLECCION("50").Cap1 <> 0 Then
                mCOLECCION("50").Total = mCOLECCION("50").Cap1
            ElseIf mCOLECCION("50").Cap2 <> 0 Then
                mCOLECCION("50").Total = mCOLECCION("50").Cap2
            ElseIf mCOLECCION("50").Cap3 <> 0 Then
                mCOLECCION("50").Total = mCOLECCION("50").Cap3
            End If

            Dim mPRIMA As CLS_CONCEPTO
            mPRIMA = mCOLECCION("PGR1")
            mPRIMA.Total = mPRIMA.Total + mCOLECCION("50").Total

            mCOLECCION("50").Exento = 0
            mCOLECCION("50").Gravado = mCOLECCION("50").Total - mCOLECCION("50").Exento

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Handles each of 31, 31C and 04A whose Reglamento is 86. It spreads the amount over a
    ''' month-sized slice and measures how much the tax on the monthly salary rises when that slice
    ''' is added. That rise divided by the slice is applied as a rate to the whole amount, and the
    ''' three results are summed into 51B, replacing its previous Total.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
            Dim mDIAS_MENUAL, mSUELDO, mBASE, mPTU As Double
            Dim mDIFERENCIA, mPROPORCIONAL, mPTU_ANUAL, mPTU_EXTRAORDINARIA As Double
            Dim mIMPUESTOS As New CLSs.CLS_IMPUESTOS
            Dim mIMPUESTOS_PTU As New CLSs.CLS_IMPUESTOS

            mCOLECCION = mCONCEPTOS
            ' The monthly salary uses the actual number of days in the month of the period start,
            ' so different months give different bases for the same daily salary.
            mDIAS_MENUAL = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSUELDO = mTRABAJADOR.SueldoDiario * mDIAS_MENUAL
            mIMPUESTOS.CalculoReglamento113_(mSUELDO)

            '// Isr de aguinaldo regalmento 86 (PE)
            If mCOLECCION("31").Reglamento = 86 Then
                ' Only 31 is reduced by EX31; 31C and 04A use their full Totals. Example: a base
                ' of 3650 gives a slice of 3650 / 365 * 30.4 = 304. If the tax rises by 30.4, the
                ' rate is 0.1 and the tax on the base is 365.
                mBASE = mCOLECCION("31").Total - mCOLECCION("EX31").Total
                mPTU = mBASE / 365 * 30.4
                Dim mSUELDO_MAS_PTU As Double
                mSUELDO_MAS_PTU = mSUELDO + mPTU
                mIMPUESTOS_PTU.CalculoReglamento113_(mSUELDO_MAS_PTU)
                mDIFERENCIA = mIMPUESTOS_PTU.ISPT - mIMPUESTOS.ISPT
                ' A zero slice comes from a zero base and would divide by zero, so the result is
                ' forced to zero instead.
                If mPTU <> 0 Then
                    mPROPORCIONAL = mDIFERENCIA / mPTU
                    mPTU_ANUAL = mBASE * mPROPORCIONAL
                Else
                    mPTU_ANUAL = 0
                End If
            Else
                mPTU_ANUAL = 0
            End If


            '// Isr de aguinaldo regalmento 86
            If mCOLECCION("31C").Reglamento = 86 Then
                mBASE = mCOLECCION("31C").Total
                mPTU = mBASE / 365 * 30.4
                Dim mSUELDO_MAS_PTU As Double
                mSUELDO_MAS_PTU = mSUELDO + mPTU
                ' The same mIMPUESTOS_PTU object serves all three blocks, and its ISPT is read
                ' right after each call to CalculoReglamento113_.
                mIMPUESTOS_PTU.CalculoReglamento113_(mSUELDO_MAS_PTU)
                mDIFERENCIA = mIMPUESTOS_PTU.ISPT - mIMPUESTOS.ISPT
                If mPTU <> 0 Then
                    mPROPORCIONAL = mDIFERENCIA / mPTU
                    mPTU_EXTRAORDINARIA = mBASE * mPROPORCIONAL
                Else
                    mPTU_EXTRAORDINARIA = 0
                End If
            Else
                mPTU_EXTRAORDINARIA = 0
            End If

            '// Isr de aguinaldo regalmento 86  finiquito
            If mCOLECCION("04A").Reglamento = 86 Then
                mBASE = mCOLECCION("04A").Total
                mPTU = mBASE / 365 * 30.4
                Dim mSUELDO_MAS_PTU As Double
                mSUELDO_MAS_PTU = mSUELDO + mPTU
                mIMPUESTOS_PTU.CalculoReglamento113_(mSUELDO_MAS_PTU)
                mDIFERENCIA = mIMPUESTOS_PTU.ISPT - mIMPUESTOS.ISPT
                If mPTU <> 0 Then
                    mPROPORCIONAL = mDIFERENCIA / mPTU
                    ' This block stores its final tax back into mPTU rather than a separate
                    ' variable, which is why the 51B sum adds mPTU alongside the other two
                    ' results.
                    mPTU = mBASE * mPROPORCIONAL
                Else
                    mPTU = 0
                End If
            Else
                mPTU = 0
            End If


            mCOLECCION("51B").Total = mPTU_ANUAL + mPTU + mPTU_EXTRAORDINARIA

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Reads PGR1 as the taxable base. Only when it is positive does it look up tax and subsidy in
    ''' the table named by the trimmed Tabla_Ispt; otherwise both stay zero. IMP1 and CRED receive
    ''' the two figures, and their difference is split between 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mBASE, mISR, mTOTAL, mSubsidio As Double
        Try

            mTRABAJADOR = mTRABAJADOR
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO


            mCOLECCION = mCONCEPTOS
            mPERIODO_ = mPERIODO


            mBASE = mCOLECCION("PGR1").Total

            mISR = 0
            mSubsidio = 0

            If mBASE > 0 Then
                mISR = CLSs.CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE)
                mSubsidio = CLSs.CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE)
            End If

            mCOLECCION("IMP1").Total = mISR
            mCOLECCION("CRED").Total = mSubsidio

            mTOTAL = (mCOLECCION("IMP1").Total - mCOLECCION("CRED").Total)
            ' A positive net goes to 51, and a negative one goes to 51A as a negative number: tax
            ' 300 and subsidy 400 give 51A = -100. A net of exactly zero writes neither concept,
            ' so both keep their prior Totals.
            If mTOTAL > 0 Then
                mCOLECCION("51").Total = mTOTAL
                mCOLECCION("51A").Total = 0
            ElseIf mTOTAL < 0 Then
                mCOLECCION("51").Total = 0
                mCOLECCION("51A").Total = mTOTAL
            End If

            ' A captured 51 clears 51A and a captured 51A clears 51. Because the 51A check runs
            ' second, 51 ends at zero when both are captured. A capture whose three values are all
            ' zero keeps the computed Total.
            If mCOLECCION("51").Capturado Then
                mCOLECCION("51A").Total = 0
                If mCOLECCION("51").Cap1 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap1
                ElseIf mCOLECCION("51").Cap2 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap2
                ElseIf mCOLECCION("51").Cap3 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap3
                End If
            End If

            If mCOLECCION("51A").Capturado Then
                mCOLECCION("51").Total = 0
                If mCOLECCION("51A").Cap1 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap1
                ElseIf mCOLECCION("51A").Cap2 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap2
                ElseIf mCOLECCION("51A").Cap3 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap3
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the period's PGR1 to a monthly equivalent, applies the 113 table to get a monthly
    ''' tax, then scales that tax back to the days worked. Outside the first period of the month it
    ''' works on month-to-date figures and subtracts what was already accumulated. Each period
    ''' therefore carries only the increment.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            mTRABAJADOR = mTRABAJADOR
            Dim mCOLECCION, mANUALESs As CLS_COLLECTION_CONCEPTOS
            Dim mBASE, mBASE_ANT, mBASE_TOTAL As Double
            Dim mTABLA_ISPT As DataTable
            Dim mLIMITE_INF, mCUOTA, mPORCIENTO, mIMPORTE_GRAVADO, mIMPORTE_MARGINAL, mSUBSIDIO, mISPT_SUBSIDIO, mISPT_FINAL, mTOTAL, mSUBSIDIO_DIARIO As Double
            Dim mTabla113, mTabla114, mTabla115 As CLS_TABLAS_IMPUESTOS
            Dim mPERIODO_ As CLS_PERIODO
            Dim mISR_TOTAL As Double

            mCOLECCION = mCONCEPTOS
            mPERIODO_ = mPERIODO
            mANUALESs = mANUALES


            ' mBASE is this period's day count from four day concepts; mBASE_ANT is the same count
            ' already accumulated this month in the annual collection.
            mBASE = mCOLECCION("DVIG").Total + mCOLECCION("DVAC").Total + mCOLECCION("DPEND").Total + mCOLECCION("DPXP").Total
            mBASE_ANT = mANUALESs("DVIG").AcumuladoMensual + mANUALESs("DPEND").AcumuladoMensual + mANUALESs("DVAC").AcumuladoMensual + mANUALESs("DPXP").AcumuladoMensual

            ' Example outside the first period: PGR1 of 7000 over 14 days plus an accumulated 8000
            ' over 16 days gives 15000 / 30 * 30.4166, about 15208. Zero days give a base of zero
            ' instead of a division by zero.
            If mPERIODO_.IsMesInicio Then
                If mBASE > 0 Then
                    mBASE_TOTAL = mCOLECCION("PGR1").Total / mBASE * 30.4166
                Else
                    mBASE_TOTAL = 0
                End If
            Else
                mBASE_TOTAL = mCOLECCION("PGR1").Total + mANUALESs("PGR1").AcumuladoMensual
                If mBASE + mBASE_ANT <> 0 Then
                    mBASE_TOTAL = mBASE_TOTAL / (mBASE + mBASE_ANT) * 30.4166
                Else
                    mBASE_TOTAL = 0
                End If
            End If


            ' A captured PGR1 replaces the Total and recomputes the base from this period's days
            ' only, even when this is not the first period of the month.
            If mCOLECCION("PGR1").Cap1 <> 0 Then
                mCOLECCION("PGR1").Total = mCOLECCION("PGR1").Cap1
                mBASE_TOTAL = IIf(mBASE > 0, mCOLECCION("PGR1").Total / mBASE * 30.4166, 0)
            ElseIf mCOLECCION("PGR1").Cap2 <> 0 Then
                mCOLECCION("PGR1").Total = mCOLECCION("PGR1").Cap2
                mBASE_TOTAL = IIf(mBASE > 0, mCOLECCION("PGR1").Total / mBASE * 30.4166, 0)
            ElseIf mCOLECCION("PGR1").Cap3 <> 0 Then
                mCOLECCION("PGR1").Total = mCOLECCION("PGR1").Cap3
                mBASE_TOTAL = IIf(mBASE > 0, mCOLECCION("PGR1").Total / mBASE * 30.4166, 0)
            End If


            ' The 113 row supplies the tax bracket and the 115 row the subsidy, both chosen by the
            ' projected monthly base.
            mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE_TOTAL)
            mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE_TOTAL)
            mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE_TOTAL)


            mLIMITE_INF = mTabla113.LimiteInferior
            mCUOTA = mTabla113.CuotaFija
            mPORCIENTO = mTabla113.Excedente / 100
            ' Monthly tax is (base minus LimiteInferior) times Excedente percent, plus CuotaFija.
            ' It is divided by 30.4166 and multiplied by the days. Example: a monthly tax of
            ' 1216.66 over 30 month-to-date days is 1200; with 600 already accumulated in IMP1,
            ' this period gets 600.
            mIMPORTE_GRAVADO = (mBASE_TOTAL - mLIMITE_INF) * mPORCIENTO
            mIMPORTE_MARGINAL = mIMPORTE_GRAVADO + mCUOTA
            If mPERIODO_.IsMesInicio Then
                mCOLECCION("IMP1").Total = mIMPORTE_MARGINAL / 30.4166 * mBASE
            Else
                mCOLECCION("IMP1").Total = mIMPORTE_MARGINAL / 30.4166 * (mBASE + mBASE_ANT) - mANUALESs("IMP1").AcumuladoMensual
            End If

            ' The subsidy is the 115 row's CuotaFija, prorated by days the same way and, outside
            ' the first period, reduced by the accumulated CRED.
            mSUBSIDIO = mTabla115.CuotaFija

            If mPERIODO_.IsMesInicio Then
                mCOLECCION("CRED").Total = mSUBSIDIO / 30.4166 * mBASE
            Else
                mCOLECCION("CRED").Total = mSUBSIDIO / 30.4166 * (mBASE + mBASE_ANT) - mANUALESs("CRED").AcumuladoMensual
            End If

            ' agregado para capturar SUBSIDIO
            If mCOLECCION("CRED").Cap1 <> 0 Then
                mCOLECCION("CRED").Total = mCOLECCION("CRED").Cap1
            ElseIf mCOLECCION("CRED").Cap2 <> 0 Then
                mCOLECCION("CRED").Total = mCOLECCION("CRED").Cap2
            ElseIf mCOLECCION("CRED").Cap3 <> 0 Then
                mCOLECCION("CRED").Total = mCOLECCION("CRED").Cap3
            End If

            'Ultima modificación cuando el subsidio es mayor al impuesto
            mISPT_SUBSIDIO = mCOLECCION("IMP1").Total - mCOLECCION("CRED").Total

            ' Here a net of zero or less goes to 51A, with zero staying zero, while
            ' d_51_ISPT_SegunTabla writes neither concept for a zero net.
            If mISPT_SUBSIDIO > 0 Then
                mCOLECCION("51").Total = mISPT_SUBSIDIO
                mCOLECCION("51A").Total = 0
            Else
                mCOLECCION("51").Total = 0
                mCOLECCION("51A").Total = mISPT_SUBSIDIO
            End If


            ' A captured concept takes its first nonzero capture; with all three at zero, the last
            ' branch sets Total to zero. Capturing 51 here does not clear 51A, nor the reverse.
            If mCOLECCION("51").Capturado Then
                If mCOLECCION("51").Cap1 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap1
                ElseIf mCOLECCION("51").Cap2 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap2
                ElseIf mCOLECCION("51").Cap3 <> 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap3
                ElseIf mCOLECCION("51").Cap1 = 0 Then
                    mCOLECCION("51").Total = mCOLECCION("51").Cap1
                End If
            End If

            If mCOLECCION("51A").Capturado Then
                If mCOLECCION("51A").Cap1 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap1
                ElseIf mCOLECCION("51A").Cap2 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap2
                ElseIf mCOLECCION("51A").Cap3 <> 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap3
                ElseIf mCOLECCION("51A").Cap1 = 0 Then
                    mCOLECCION("51A").Total = mCOLECCION("51A").Cap1
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a fixed 30-day month for the salary. Concept 30 under Reglamento 86 takes its tax from
    ''' Cap1 of a captured 51B or, failing that, of a captured 51D, and is computed only when
    ''' neither is captured. Concept 21 under Reglamento 86 is always computed. Both use the amount
    ''' net of EX30 or EX21, a slice of base / 365 * 30, and the tax rise over that slice as a rate.
    ''' The sum replaces 51B's Total.
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mTRABAJADOR = mTRABAJADOR
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
            Dim mDIAS_MENUAL, mSUELDO As Double
            Dim mBASE, mISR_DIFERENCIA, mPROPORCIONAL, mISR_PARTE1, mISR_ANUAL, mVACACIONES, mISR_VACACIONES As Double
            Dim mIMPUESTOS As New CLSs.CLS_IMPUESTOS
            Dim mIMPUESTOS_VACACIONES As New CLSs.CLS_IMPUESTOS

            Dim mSEMANA_PERIODO, mDIAS_PERIODO, mPERIODO_BASE, mSUELDO_MAS_PERIODO, mVACACIONES_PROPORCIONAL As Double
            Dim mIMPUESTOS_VACACIONES_PROPORCIONAL As New CLSs.CLS_IMPUESTOS

            mCOLECCION = mCONCEPTOS
            mDIAS_MENUAL = 30

            mSUELDO = mTRABAJADOR.SueldoDiario * mDIAS_MENUAL
            mIMPUESTOS.CalculoReglamento113_(mSUELDO)

            '// Isr de aguinaldo regalmento 86 (PE)
            If mCOLECCION("30").Reglamento = 86 Then
                If mCOLECCION("51B").Capturado Then
                    mISR_PARTE1 = mCOLECCION("51B").Cap1
                ElseIf mCOLECCION("51D").Capturado Then
                    mISR_PARTE1 = mCOLECCION("51D").Cap1
                Else
                    mBASE = mCOLECCION("30").Total - mCOLECCION("EX30").Total
                    ' Example: a net base of 7300 gives a slice of 600. If the tax rises by 60,
                    ' the rate is 0.1 and the tax on the base is 730.
                    mVACACIONES = mBASE / 365 * mDIAS_MENUAL
                    mSUELDO_MAS_PERIODO = mSUELDO + mVACACIONES
                    mIMPUESTOS_VACACIONES.CalculoReglamento113_(mSUELDO_MAS_PERIODO)
                    mISR_DIFERENCIA = mIMPUESTOS_VACACIONES.ISPT - mIMPUESTOS.ISPT
                    If mVACACIONES <> 0 Then
                        mPROPORCIONAL = mISR_DIFERENCIA / mVACACIONES
                        mISR_PARTE1 = mBASE * mPROPORCIONAL
                    Else
                        mISR_PARTE1 = 0
                    End If
                End If
            Else
                mISR_PARTE1 = 0
            End If


            '// Isr de aguinaldo regalmento 86
            If mCOLECCION("21").Reglamento = 86 Then
                mBASE = mCOLECCION("21").Total - mCOLECCION("EX21").Total
                mVACACIONES_PROPORCIONAL = mBASE / 365 * mDIAS_MENUAL
                mSUELDO_MAS_PERIODO = mSUELDO + mVACACIONES_PROPORCIONAL
                mIMPUESTOS_VACACIONES_PROPORCIONAL.CalculoReglamento113_(mSUELDO_MAS_PERIODO)
                mISR_DIFERENCIA = mIMPUESTOS_VACACIONES_PROPORCIONAL.ISPT - mIMPUESTOS.ISPT
                If mVACACIONES_PROPORCIONAL <> 0 Then
                    mPROPORCIONAL = mISR_DIFERENCIA / mVACACIONES_PROPORCIONAL
                    mISR_VACACIONES = mBASE * mPROPORCIONAL
                Else
                    mISR_VACACIONES = 0
                End If
            Else
                mISR_VACACIONES = 0
            End If

            mCOLECCION("51B").Total = mISR_PARTE1 + mISR_VACACIONES

            ' For a period that is IsEspecial but not IsEspecial2, 51, 51A, IMP1 and CRED are
            ' zeroed. The zeros stand only if this runs after d_51_ISPT_ or d_51_ISPT_SegunTabla.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCOLECCION("51A").Total = 0
                mCOLECCION("51").Total = 0
                mCOLECCION("IMP1").Total = 0
                mCOLECCION("CRED").Total = 0
            End If

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Applies the tax rate on a monthly salary to PGR3 and assigns the result to 51C, replacing
    ''' its prior Total. The salary is days in the period's starting month times SueldoDiario, and
    ''' the rate is its tax divided by that salary. Example: a salary of 15000 with a tax of 1500 is
    ''' a rate of 0.1, so a PGR3 of 2000 gives 200. A zero daily salary makes the Double division
    ''' give NaN or infinity instead of throwing, so the catch is not reached.
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
            Dim mDIAS_MENUAL, mSUELDO, mBASE, mPROPORCIONAL As Double
            Dim mISR As Double = 0
            Dim mIMPUESTOS As New CLSs.CLS_IMPUESTOS

            mCOLECCION = mCONCEPTOS
            mDIAS_MENUAL = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSUELDO = mTRABAJADOR.SueldoDiario * mDIAS_MENUAL
            mIMPUESTOS.CalculoReglamento113_(mSUELDO)
            mPROPORCIONAL = mIMPUESTOS.ISPT / mSUELDO
            mBASE = mCOLECCION("PGR3").Total
            mISR = mBASE * mPROPORCIONAL
            mCOLECCION("51C").Total = mISR

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' When 51D is captured, Total is Cap1 if Cap3 is zero; any nonzero Cap3 instead sets the fixed
    ''' value 0.01 whatever Cap1 holds. An uncaptured 51D is left unchanged.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'se calcula abajo de los subsidios en CLS_EMPLEADO
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("51D")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap3 = 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    mCONCEPTO.Total = 0.01
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first nonzero capture to 51B without checking Capturado. If it runs after the
    ''' two Reglamento 86 methods, it overrides what they wrote; with all captures zero, the
    ''' computed Total stays.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS

            mCOLECCION = mCONCEPTOS

            If mCOLECCION("51B").Cap1 <> 0 Then
                mCOLECCION("51B").Total = mCOLECCION("51B").Cap1
            ElseIf mCOLECCION("51B").Cap2 <> 0 Then
                mCOLECCION("51B").Total = mCOLECCION("51B").Cap2
            ElseIf mCOLECCION("51B").Cap3 <> 0 Then
                mCOLECCION("51B").Total = mCOLECCION("51B").Cap3
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1, or zero when Cap1 is zero; Cap2 and Cap3 are ignored. Otherwise
    ''' each balance entry for 51C adds to Total: its Descuento when that leaves something
    ''' outstanding, else its whole Saldo. The concept's Saldo becomes what is left.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' A missing balance collection skips the loop and leaves Total as it was.
                If Not mSALDOS Is Nothing Then
                    For Each mSALDO As CLS_SALDOS In mSALDOS
                        Dim mSALDO_ELIMINADO As Double
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' Example: Saldo 500 with Descuento 200 leaves 300, so 200 is added
                            ' and Saldo becomes 300. Saldo 150 with Descuento 200 leaves -50, so
                            ' only 150 is added and Saldo becomes 0. With several 51C entries the
                            ' amounts add up in Total, but Saldo keeps only the last entry's
                            ' remainder.
                            mSALDO_ELIMINADO = mSALDO.Saldo - mSALDO.Descuento
                            Dim mSALDO_CORRECTO As CLS_CONCEPTO
                            mSALDO_CORRECTO = mCONCEPTOS("51C")
                            mSALDO_CORRECTO.Total = mSALDO_CORRECTO.Total + IIf(mSALDO_ELIMINADO > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mSALDO_ELIMINADO > 0, mSALDO_ELIMINADO, 0)
                        End If
                    Next

                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function


End Class
End Namespace
