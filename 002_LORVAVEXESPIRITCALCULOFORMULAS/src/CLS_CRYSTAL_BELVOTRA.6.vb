' Payroll concept formulas for one employee and one period. Each method reads concept items by
' code from the mCONCEPTOS collection and writes their Total, Exento and Gravado in place; some
' methods also read monthly accumulations from mANUALES. No method returns a value, so the results
' exist only in the collection. p_45A, p_50 and p_56B add their totals into PGR1, and the d_51
' variants read PGR1 as the taxable base, so those additions must run first if the tax is to
' include them. A captured value (Capturado, Cap1 to Cap3) overrides the computed one, and each
' method catches its own errors and shows them in a message box, so one failure does not stop the
' others.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.Datos
Imports LORVAVEX.ESPIRIT.CALCULO.__CLS_FORMULAS
Imports LORVAVEX.ESPIRIT.REPORTES.LOGIC_REPORTES
Imports Consoft
Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes a voucher complement as 10% of the daily salary times the net days of the period,
    ''' capped at the minimum wage times the same days. The result is added to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim oM As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' The total is zeroed before anything else, so if a later step throws, the concept
                ' is left at zero rather than keeping a value it already held.
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim mDIAS As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mMES As Double = .Item("DVIG").Total _
                            + .Item("DVAC").Total _
                            + .Item("SEPD").Total _
                            + .Item("DPEND").Total
                ' Subtracting the difference (DAUS - DIASO) removes absence days but adds DIASO
                ' days back. For example, DVIG 28, DVAC 2, DAUS 3 and DIASO 1 give 30 - (3 - 1) =
                ' 28.
                mMES -= .Item("DAUS").Total - .Item("DIASO").Total
                Dim mACUMULADO As Double = oM("DVIG").AcumuladoMensual _
                            + oM("DVAC").AcumuladoMensual _
                            + oM("SEPD").AcumuladoMensual _
                            + oM("DPEND").AcumuladoMensual
                mACUMULADO -= oM("DAUS").AcumuladoMensual + oM("DIASO").AcumuladoMensual
                Dim mTOTAL As Double = mMES + mACUMULADO
                Dim mSMG As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' This is the ceiling: minimum wage per day times the net days. With a minimum
                ' wage of 200 and 28 days, the cap is 5600.
                Dim mSMGADIA As Double = mSMG * mMES
                ' A captured amount replaces the 10% formula. With SueldoDiario 300 and 28 days,
                ' the formula gives 300 * 28 * 0.1 = 840.
                If .Item("45A").Capturado Then
                    .Item("45A").Total = .Item("45A").Cap1
                Else
                    .Item("45A").Total = mTRABAJADOR.SueldoDiario * mMES * 0.1
                End If
                ' The cap is applied after the capture choice, so a captured amount above the
                ' ceiling is also cut down to it.
                If .Item("45A").Total > mSMGADIA Then
                    .Item("45A").Total = mSMGADIA
                End If
                ' PGR1 is accumulated rather than assigned, so each call adds this total again.
                .Item("PGR1").Total += .Item("45A").Total
                ' Exento is fixed at zero, so the whole amount ends up in Gravado.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed. Concept values already written before the failure
            ' stay as they are.
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the disability subsidy only when the Subsidio_Incap parameter is nonzero. The first
    ''' nonzero capture field picks the method: days at 40% of the daily salary, days at the full
    ''' daily salary, or a fixed amount. Unlike the other perceptions in this file, it does not add
    ''' to PGR1.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap Then
                    ' Cap1 and Cap2 are day counts, and Cap3 is an amount. For example,
                    ' SueldoDiario 200 with Cap1 = 3 gives 200 * 0.4 * 3 = 240. If all three are
                    ' zero, Total keeps whatever it already held.
                    If .Item("46").Cap1 Then
                        .Item("46").Total = mTRABAJADORc.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 Then
                        .Item("46").Total = mTRABAJADORc.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' Subsidio_Incap works both as an on/off flag and as a mode. A value of
                    ' exactly 1 makes the whole total taxable; any other nonzero value makes it
                    ' all exempt.
                    .Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, .Item("46").Total)
                    .Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, .Item("46").Total, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net salary adjustment. It takes the first nonzero capture field as the amount, adds it to
    ''' PGR1 and treats it as fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            '50 AJUSTE SUELDO NETO  

            With mCONCEPTOS

                ' Cap1 is checked before Cap2, which is checked before Cap3, and a field counts
                ' only when it is nonzero. If none is set, Total is not reset, and its existing
                ' value is still added to PGR1 below.
                If .Item("50").Cap1 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With  'mCONCEPTOS

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Infonavit reimbursement. It follows the same pattern as concept 50: the first nonzero
    ''' capture field becomes the total, which is added to PGR1 and taxed in full.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the withholding on profit sharing (08A) and on concepts 31 and 31A under the
    ''' regulation-86 method. Each amount is spread over an average month and added to a 30-day
    ''' salary, and the extra tax this causes is turned into an effective rate. That rate is then
    ''' applied to the full amount. The result goes only to 51B, is never negative, and is not added
    ''' to 51 or to PGR1 here.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                Dim mDIAS As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mSDIA As Double
                Dim mSMES As Double
                Dim mPTU As Double
                Dim mPRO As Double
                Dim mISPT As Double
                Dim mDIAPROMEDIO As Double

                Dim mIMP_PTU As New CLS_IMPUESTOS
                Dim mIMP_PRO As New CLS_IMPUESTOS
                Dim mIMP_PTUPRO As New CLS_IMPUESTOS

                Dim mIMPUESTO_PTU As Double
                Dim mIMPUESTO_PRO As Double
                Dim mTOTAL_DIAS_PTU_PRO As Double
                Dim mTOTAL_DIAS_PTU As Double
                Dim mTOTAL_DIAS_PRO As Double
                Dim mIMPUESTO_PTUPRO As Double
                Dim mDIAS_PTU_PRO As Double

                mSDIA = mTRABAJADOR.SueldoDiario
                ' The monthly salary always uses 30 days, whatever the calendar length of the
                ' period's month.
                mSMES = mSDIA * 30
                mIMPUESTO_PTU = 0
                mIMPUESTO_PRO = 0

                'Calcular impuestos ptu procesar
                mIMP_PTUPRO.CalculoReglamento113_(mSMES)
                'calcular ptu
                If .Item("51B").Capturado Then
                    ' A captured 51B skips the whole calculation and takes Cap1 as the amount.
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' Profit sharing is taxed here only when concept 08A is set to regulation 86.
                    ' Otherwise its part is zero.
                    If .Item("08A").Reglamento = 86 Then
                        mPTU = .Item("08A").Total
                        ' Annual amount turned into a monthly share. For example, a PTU of 3650
                        ' gives 3650 / 365 * 30.4 = 304.
                        mDIAPROMEDIO = (mPTU / 365) * 30.4
                        mTOTAL_DIAS_PTU = mSMES + mDIAPROMEDIO

                        mIMP_PTU.CalculoReglamento113_(mTOTAL_DIAS_PTU)
                        'CALCULO DEL IMPUESTO DE PTU
                        mIMPUESTO_PTU = mIMP_PTU.ISPT - mIMP_PTUPRO.ISPT
                        ' The rate is the incremental tax divided by the monthly share, and it is
                        ' then applied to the whole PTU. If the incremental tax on 304 is 60, the
                        ' rate is about 0.197, and 3650 * 0.197 is about 720. A zero share avoids
                        ' the division.
                        If mDIAPROMEDIO <> 0 Then
                            mISPT = mIMPUESTO_PTU / mDIAPROMEDIO
                            mIMPUESTO_PTU = mPTU * mISPT
                        Else
                            mIMPUESTO_PTU = 0
                        End If
                    Else
                        mIMPUESTO_PTU = 0
                    End If
                    'Calcular PRO
                    If .Item("31").Reglamento = 86 Then
                        ' For concept 31 only the part above its exempt counterpart EX31 is taxed.
                        mPRO = .Item("31").Total - .Item("EX31").Total
                        mDIAPROMEDIO = (mPRO / 365) * 30.4
                        mTOTAL_DIAS_PRO = mSMES + mDIAPROMEDIO

                        ' The same mIMP_PTU object is reused for each calculation, so its ISPT is
                        ' read right after each call, before the next call replaces it.
                        mIMP_PTU.CalculoReglamento113_(mTOTAL_DIAS_PRO)
                        mIMPUESTO_PTUPRO = mIMP_PTU.ISPT - mIMP_PTUPRO.ISPT
                        If mDIAPROMEDIO <> 0 Then
                            mISPT = mIMPUESTO_PTUPRO / mDIAPROMEDIO
                            mIMPUESTO_PRO += mPRO * mISPT
                        Else
                            mIMPUESTO_PRO += 0
                        End If
                    Else
                        mIMPUESTO_PRO += 0
                    End If
                    ' Concept 31A is added on top of concept 31 with +=, and here no exempt part
                    ' is subtracted.
                    If .Item("31A").Reglamento = 86 Then
                        mPRO = .Item("31A").Total
                        mDIAPROMEDIO = (mPRO / 365) * 30.4
                        mTOTAL_DIAS_PRO = mSMES + mDIAPROMEDIO

                        mIMP_PTU.CalculoReglamento113_(mTOTAL_DIAS_PRO)
                        mIMPUESTO_PTUPRO = mIMP_PTU.ISPT - mIMP_PTUPRO.ISPT
                        If mDIAPROMEDIO <> 0 Then
                            mISPT = mIMPUESTO_PTUPRO / mDIAPROMEDIO
                            mIMPUESTO_PRO += mPRO * mISPT
                        Else
                            mIMPUESTO_PRO += 0
                        End If
                    Else
                        mIMPUESTO_PRO += 0
                    End If
                    ' The PTU part and the two PRO parts are summed. A negative sum is clamped to
                    ' zero.
                    .Item("51B").Total = mIMPUESTO_PRO + mIMPUESTO_PTU
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes ISR and employment subsidy on the current PGR1 from the table the period names. The
    ''' net result goes to 51 when positive, or as a negative value to 51A when the subsidy is
    ''' larger. Captured values then override.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
                Dim mBASE As Double = .Item("PGR1").Total
                Dim mISPT As Double = 0
                Dim mSUBSIDIO As Double = 0
                ' A base of zero or less skips the table lookups, so both tax and subsidy are
                ' zero.
                If mBASE > 0 Then
                    ' The table name is trimmed before the lookup, so trailing padding in the
                    ' period's field does not break it.
                    mISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE)
                    mSUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE)
                End If
                .Item("IMP1").Total = mISPT
                .Item("CRED").Total = mSUBSIDIO
                'COMPARACION DE IMPUESTO ISPT CONTRA EL SUBSIDIO AL EMPLEO
                Dim mIMPUESTO As Double = .Item("IMP1").Total - .Item("CRED").Total
                'SI HAY IMPUESTO, ASIGNAR AL CONCEPTO 51
                'SI NO HAY IMPUESTO Y DEBE SUBSIDIO, ASIGNARSELO A A ISR NEGATIVO
                If mIMPUESTO > 0 Then
                    ' Tax 500 against subsidy 200 puts 300 in 51. When the net is exactly zero,
                    ' neither branch runs, and 51 and 51A keep the values they already held.
                    .Item("51").Total = mIMPUESTO
                    .Item("51A").Total = 0
                ElseIf mIMPUESTO < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mIMPUESTO
                End If
                'MODIFICACION MANUAL
                If .Item("51").Capturado Then
                    ' A captured 51 clears 51A and uses its first nonzero capture field. If none
                    ' is set, 51 keeps the computed value.
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If
                ' This check runs after the 51 override, so when both are captured, 51A wins and
                ' 51 ends at zero.
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If
            End With 'mCONCEPTO
        Catch ex As Exception
            ' The employee's key is included in the message so the failing record can be
            ' identified.
            MessageBox.Show("d_51_ISPT_SegunTabla (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' ISR with projection. At month end it taxes the accumulated monthly income plus the current
    ''' PGR1 and subtracts the tax already withheld that month. In other periods it scales the
    ''' income to DiasProyecta days, takes the table tax and credit, and prorates them back to the
    ''' days worked. IMP1 and CRED feed the same 51/51A split as the table-based variant.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mBASE As Double
                ' Days counted for proration: paid, suspension, pending, vacation and DIASC days,
                ' less absences.
                Dim mMES As Double = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                mMES -= .Item("DAUS").Total
                Dim mACUMULADO As Double = mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual
                mACUMULADO -= mANUALES("DAUS").AcumuladoMensual
                Dim mTOTAL As Double = mMES + mACUMULADO

                Dim TABLA113 As CLS_TABLAS_IMPUESTOS
                Dim TABLA114 As CLS_TABLAS_IMPUESTOS
                Dim TABLA115 As CLS_TABLAS_IMPUESTOS
                Dim mSUBSIDIO As Double
                Dim mIMPUESTO As Double
                Dim mCREDITO As Double
                Dim mIMPUESTOEXCEDENTE As Double
                Dim mDIASPROYECTAR As Double

                mDIASPROYECTAR = gPARAMS02.DiasProyecta


                ' Without positive taxable income, tax, subsidy and credit are all set to zero
                ' below.
                If .Item("PGR1").Total > 0 Then

                    If mPERIODO.IsMesFin Then
                        ' At month end the base is the whole month's taxable income: the
                        ' accumulation plus this period. It is zero when no days are counted.
                        mBASE = IIf(mMES > 0, mANUALES("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                    Else
                        ' Outside month end, the income to date is projected to DiasProyecta days.
                        ' For example, (2000 + 2000) / 15 * 30 = 8000. IIf evaluates both
                        ' branches, so with zero days the Double division still runs, giving
                        ' infinity or NaN, but the 0 branch is the one returned.
                        mBASE = IIf(mMES > 0, ((mTRABAJADOR.PGR1_anterior + .Item("PGR1").Total) / mMES) * mDIASPROYECTAR, 0)
                    End If

                    ' A captured PGR1 replaces both the total and the base, so no projection
                    ' applies.
                    If .Item("PGR1").Cap1 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mBASE = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mBASE = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mBASE = .Item("PGR1").Total
                    End If

                    TABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE)
                    TABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE)
                    TABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE)

                    Dim mLI113 As Double = TABLA113.LimiteInferior
                    Dim mCUOTAFIJA113 As Double = TABLA113.CuotaFija
                    Dim mEXCEDENTE113 As Double = TABLA113.Excedente / 100
                    Dim mCUOTAFIJA115 As Double
                    ' Tax is the excess over the lower limit times the rate, plus the fixed fee.
                    ' With a lower limit of 8000, a rate of 20 and a fixed fee of 700, a base of
                    ' 10000 gives 2000 * 0.2 + 700 = 1100.
                    mIMPUESTOEXCEDENTE = ((mBASE - mLI113) * mEXCEDENTE113) + mCUOTAFIJA113

                    If mPERIODO.IsMesFin Then
                        ' At month end only the part not yet withheld this month is charged.
                        mIMPUESTO = mIMPUESTOEXCEDENTE - mANUALES("IMP1").AcumuladoMensual
                    Else
                        ' Outside month end the projected tax is prorated to the days worked. For
                        ' example, 1100 / 30 * 15 = 550.
                        mIMPUESTO = (mIMPUESTOEXCEDENTE / mDIASPROYECTAR) * mMES
                    End If

                    .Item("IMP1").Total = mIMPUESTO
                    ' Only Cap1 is honoured for IMP1 and CRED here.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    .Item("SUBS").Total = 0
                    mCUOTAFIJA115 = TABLA115.CuotaFija
                    If mPERIODO.IsMesFin Then
                        ' The credit comes from the fixed fee of table 115. At month end the
                        ' credit already given is subtracted, and the rest is prorated by mMES
                        ' over the period's days.
                        mCREDITO = mCUOTAFIJA115 - mANUALES("CRED").AcumuladoMensual
                        mCREDITO = (mCREDITO / mPERIODO.Dias) * mMES
                    Else
                        mCREDITO = (mCUOTAFIJA115 / mDIASPROYECTAR) * mMES
                    End If
                    .Item("CRED").Total = mCREDITO
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                'COMPARACION DE IMPUESTO ISPT CONTRA EL SUBSIDIO AL EMPLEO
                Dim mTOTAL_IMPUESTO As Double = .Item("IMP1").Total - .Item("CRED").Total
                'SI HAY IMPUESTO, ASIGNAR AL CONCEPTO 51
                'SI NO HAY IMPUESTO Y DEBE SUBSIDIO, ASIGNARSELO A A ISR NEGATIVO
                If mTOTAL_IMPUESTO > 0 Then
                    ' The net of tax minus credit decides between 51 and 51A, as in the
                    ' table-based variant, and a zero net leaves both untouched.
                    .Item("51").Total = mTOTAL_IMPUESTO
                    .Item("51A").Total = 0
                ElseIf mTOTAL_IMPUESTO < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mTOTAL_IMPUESTO
                End If
                'MODIFICACION MANUAL
                If .Item("51").Capturado Then
                    ' Here manual overrides read only Cap1. When both are captured, 51A is applied
                    ' last and wins.
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With 'mCONCEPTO
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's income by multiplying the current PGR1 by the periods left in the
    ''' month, including this one, and adding what has already accumulated. The table tax and credit
    ''' are computed on that base, the amounts already withheld or granted are subtracted, and the
    ''' remainder is split evenly over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mBASE As Double
                Dim mISPT As Double
                Dim mSUBSIDIO As Double
                Dim mLIMITE_INF As Double
                Dim mCUOTIF As Double
                Dim mCUOTAFIJA115 As Double
                Dim mEXCEDENTE As Double
                Dim mTOTET As CLS_TABLAS_IMPUESTOS
                Dim mTOTME As CLS_TABLAS_IMPUESTOS
                Dim mTOTSE As CLS_TABLAS_IMPUESTOS
                ' Remaining periods including the current one. In a month of 4 periods, period 2
                ' gives 3. A result of zero or less is forced to 1, so the later division cannot
                ' be by zero.
                Dim mSECUENCIAS As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If mSECUENCIAS <= 0 Then
                    mSECUENCIAS = 1
                End If
                ' A captured PGR1 becomes the base directly, without projection or accumulation.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mBASE = .Item("PGR1").Total
                Else
                    ' For example, a PGR1 of 2000 with 3 periods left and 2000 already accumulated
                    ' gives 2000 * 3 + 2000 = 8000.
                    mBASE = .Item("PGR1").Total * mSECUENCIAS + mANUALES("PGR1").AcumuladoMensual
                End If
                ' The test uses this period's PGR1, not the projected base, so a period with no
                ' taxable income zeroes everything even if the month has accumulated income.
                If .Item("PGR1").Total > 0 Then
                    mTOTET = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE)
                    mTOTME = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE)
                    mTOTSE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE)

                    'MODIFICACION MANUAL
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLIMITE_INF = mTOTET.LimiteInferior
                        mCUOTIF = mTOTET.CuotaFija
                        mEXCEDENTE = mTOTET.Excedente / 100
                        mISPT = ((mBASE - mLIMITE_INF) * mEXCEDENTE) + mCUOTIF
                        ' The month's tax on the projected base, minus the ISR already withheld
                        ' this month.
                        .Item("IMP1").Total = mISPT - mANUALES("IMP1").AcumuladoMensual
                    End If
                    'MODIFICACION MANUAL
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        mCUOTAFIJA115 = mTOTSE.CuotaFija
                        ' The month's credit from table 115, minus the credit already granted this
                        ' month.
                        .Item("CRED").Total = mCUOTAFIJA115 - mANUALES("CRED").AcumuladoMensual
                    End If

                    ' Both values are divided by the remaining periods, and this division also
                    ' applies to captured IMP1 and CRED. For example, 1100 - 275 = 825 over 3
                    ' periods gives 275.
                    .Item("IMP1").Total = .Item("IMP1").Total / mSECUENCIAS
                    .Item("CRED").Total = .Item("CRED").Total / mSECUENCIAS

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                Dim mTOTAL_IMPUESTO As Double = .Item("IMP1").Total - .Item("CRED").Total
                If mTOTAL_IMPUESTO > 0 Then
                    ' A positive net goes to 51 and a negative one to 51A, and a zero net leaves
                    ' both as they were.
                    .Item("51").Total = mTOTAL_IMPUESTO
                    .Item("51A").Total = 0
                ElseIf mTOTAL_IMPUESTO < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mTOTAL_IMPUESTO
                End If
                'MODIFICACION MANUAL
                If .Item("51").Capturado Then
                    ' Capture fields are tried in the order Cap1, Cap2, Cap3. Because 51A is
                    ' checked afterwards, it takes precedence when both are captured.
                    If .Item("51").Cap1 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If

            End With 'mCONCEPTO


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly projection for weekly and biweekly payrolls. Future periods are projected at the
    ''' daily salary, and the tax and credit are prorated by the days of this period. Outside month
    ''' end, a negative ISR is withheld by making the credit equal to the tax. At month end, a
    ''' negative ISR is scaled by the days actually counted in the month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mBASE As Double
                Dim mISPT As Double
                Dim mSUBSIDIO As Double
                Dim mLIMITE_INF As Double
                Dim mCUOTIF As Double
                Dim mCUOTAFIJA115 As Double
                Dim mEXCEDENTE As Double
                Dim mTOTET As CLS_TABLAS_IMPUESTOS
                Dim mTOTME As CLS_TABLAS_IMPUESTOS
                Dim mTOTSE As CLS_TABLAS_IMPUESTOS
                Dim mRECEET As Double
                Dim mRECEME As Double
                Dim mRECESE As Double
                ' Periods left including the current one, with a minimum of 1.
                Dim mSECUENCIAS As Double = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If mSECUENCIAS <= 0 Then
                    mSECUENCIAS = 1
                End If
                ' Only the category SEMANAL counts 7 days per period. Every other category counts
                ' 15.
                Dim mDIAS_SEMANA As Integer = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                ' Days of the future periods, excluding the current one, which are projected at
                ' the daily salary. Weekly with 4 periods at period 2 gives 3 * 7 - 7 = 14. At
                ' month end it is 0.
                Dim mSUELDO30 As Double = IIf(mPERIODO.IsMesFin, 0, mSECUENCIAS * mDIAS_SEMANA)
                If mSUELDO30 > 0 Then
                    mSUELDO30 -= mDIAS_SEMANA
                End If
                ' Days of the current and remaining periods, which is 21 in the same example.
                ' Outside month end it is at least one period's days, so the divisions below never
                ' divide by zero. At month end it is 0, but it is not used then.
                Dim mSUELDOTOTAL As Double = IIf(mPERIODO.IsMesFin, 0, mSECUENCIAS * mDIAS_SEMANA)
                ' Nominal days in the month: 4 weekly periods give 28.
                Dim mDIASMES As Integer = mPERIODO.SecuenciasMes * mDIAS_SEMANA

                Dim mTOTAL As Double = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                ' mACUMULADO already includes mTOTAL and is stored as an Integer, so fractional
                ' day counts are rounded.
                Dim mACUMULADO As Integer = mTOTAL + mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mBASE = .Item("PGR1").Total
                Else
                    ' For example, a PGR1 of 2100, an accumulation of 2100, and SueldoDiario 300
                    ' for 14 projected days give 2100 + 2100 + 4200 = 8400.
                    mBASE = .Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * mSUELDO30)
                End If

                If .Item("PGR1").Total > 0 Then
                    mTOTET = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE)
                    mTOTME = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE)
                    mTOTSE = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE)
                    'IMPUESTO
                    'MODIFICACION MANUAL
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLIMITE_INF = mTOTET.LimiteInferior
                        mCUOTIF = mTOTET.CuotaFija
                        mEXCEDENTE = mTOTET.Excedente / 100
                        mISPT = ((mBASE - mLIMITE_INF) * mEXCEDENTE) + mCUOTIF
                        ' Only the SEMANAL and QUINCENAL categories assign IMP1 here. For any
                        ' other category, IMP1 keeps its existing value.
                        If mPERIODO.Categoria = "SEMANAL" Then
                            If mPERIODO.IsMesFin Then
                                ' The guard adds mTOTAL to a sum that already contains it. When
                                ' both add up to zero, no tax is charged.
                                If mACUMULADO + mTOTAL = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = mISPT - mANUALES("IMP1").AcumuladoMensual
                                End If
                            Else
                                If mACUMULADO + mTOTAL = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    ' Weekly, outside month end: the remaining tax is prorated by
                                    ' this period's days. For example, (1100 - 275) / 21 * 7 =
                                    ' 275.
                                    .Item("IMP1").Total = (mISPT - mANUALES("IMP1").AcumuladoMensual) / mSUELDOTOTAL * mTOTAL
                                End If
                            End If
                        End If

                        If mPERIODO.Categoria = "QUINCENAL" Then
                            If mPERIODO.IsMesFin Then
                                If mACUMULADO + mTOTAL = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = mISPT - mANUALES("IMP1").AcumuladoMensual
                                End If
                            Else
                                If mACUMULADO + mTOTAL = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    ' Biweekly, outside month end: the full projected tax is
                                    ' prorated by days without subtracting the accumulated IMP1,
                                    ' unlike the weekly branch.
                                    .Item("IMP1").Total = (mISPT / mSUELDOTOTAL) * mTOTAL
                                End If
                            End If
                        End If

                    End If

                    'MODIFICACION MANUAL
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        mCUOTAFIJA115 = mTOTSE.CuotaFija
                        ' A credit is computed only when table 115 gives a positive fixed fee,
                        ' prorated the same way as the tax in each category.
                        If mCUOTAFIJA115 > 0 Then
                            If mPERIODO.Categoria = "SEMANAL" Then
                                If mPERIODO.IsMesFin Then
                                    If mACUMULADO + mTOTAL = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = mCUOTAFIJA115 - mANUALES("CRED").AcumuladoMensual
                                    End If
                                Else 'si no es fin de mes
                                    If mACUMULADO + mTOTAL = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = (mCUOTAFIJA115 - mANUALES("CRED").AcumuladoMensual) / mSUELDOTOTAL * mTOTAL
                                    End If
                                End If
                            End If

                            If mPERIODO.Categoria = "QUINCENAL" Then
                                If mPERIODO.IsMesFin Then
                                    If mACUMULADO + mTOTAL = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = mCUOTAFIJA115 - mANUALES("CRED").AcumuladoMensual
                                    End If
                                Else 'si no es fin de mes
                                    If mACUMULADO + mTOTAL = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = (mCUOTAFIJA115 / mSUELDOTOTAL) * mTOTAL
                                    End If
                                End If
                            End If
                        Else
                            ' With no positive fixed fee, any credit already granted this month is
                            ' reversed as a negative credit.
                            .Item("CRED").Total = 0
                            If mANUALES("CRED").AcumuladoMensual > 0 Then
                                .Item("CRED").Total = mANUALES("CRED").AcumuladoMensual * -1
                            End If
                        End If
                    End If


                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' A positive net goes to 51 and a negative one to 51A, and a zero net leaves both
                ' as they were.
                Dim mTOTAL_IMPUESTO As Double = .Item("IMP1").Total - .Item("CRED").Total
                If mTOTAL_IMPUESTO > 0 Then
                    .Item("51").Total = mTOTAL_IMPUESTO
                    .Item("51A").Total = 0
                ElseIf mTOTAL_IMPUESTO < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mTOTAL_IMPUESTO
                End If
                'MOVIMIENTO DE ISR NEGATIVO EN PERIODOS PARCIALES AL MES FINAL
                If mPERIODO.IsMesFin = False And .Item("51A").Total <> 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                    .Item("CRED").Total = .Item("IMP1").Total
                End If

                If mPERIODO.IsMesFin = True And .Item("51A").Total < 0 Then
                    ' At month end, a negative ISR is scaled by the days counted over the nominal
                    ' month. For example, -400 / 28 * 21 = -300.
                    .Item("51A").Total = .Item("51A").Total / mDIASMES * (mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mTOTAL)
                End If
                'MODIFICACION MANUAL
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With 'mCONCEPTO


        Catch ex As Exception
            ' Errors are shown with the employee's key and swallowed, so concepts already written
            ' before the failure stay as they are.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
End Class
