' Payroll concept formulas that read and write the Total, Exento and Gravado of entries in a
' shared concepts collection keyed by code strings, so their call order matters. The 50 and 50B
' formulas add into PGR1, which the 51 formulas later read as their income base. The 51 variants
' compute IMP1 from a bracket row (LimiteInferior, CuotaFija, Excedente percent), take CRED from
' the 115 row's CuotaFija, subtract the two and route a positive result to 51 and a negative one
' to 51A. Monthly accumulations held in mANUALES are subtracted or prorated, so each period
' records its share of the month, and Cap1 to Cap3 captures override computed values. Any
' exception is shown in a message box and swallowed; results stay in the collection, and no method
' sets a return value.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

#Region "IMPUESTOS"



    ''' <summary>
    ''' Sets concept 50's Total from a capture, adds it into PGR1 and marks all of it as gravado.
    ''' Because PGR1 is increased rather than set, running this twice for the same worker counts 50
    ''' twice.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mUNC As CLS_CONCEPTO
                ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. With Cap1 = 0,
                ' Cap2 = 250 and Cap3 = 100, Total becomes 250. If all three are zero, Total keeps
                ' whatever value it already had.
                If .Item("50").Cap1 <> 0 Then .Item("50").Total = .Item("50").Cap1 Else If .Item("50").Cap2 <> 0 Then .Item("50").Total = .Item("50").Cap2 Else If .Item("50").Cap3 <> 0 Then .Item("50").Total = .Item("50").Cap3
                mUNC = .Item("PGR1")
                ' PGR1 is the running income base that the 51 formulas read, so this must run
                ' before them.
                mUNC.Total = mUNC.Total + .Item("50").Total
                .Item("50").Exento = 0
                ' With Exento forced to 0, Gravado always equals Total, for example 250.
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            ' Any exception stops the method here, and concepts already updated keep their new
            ' values.
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 50, except that only Cap1 is used and only when the Capturado flag
    ''' is set. Otherwise, Total is left as computed before this call and is still added into PGR1.
    ''' </summary>
    Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("50B").Capturado Then .Item("50B").Total = .Item("50B").Cap1
                Dim mUNC As CLS_CONCEPTO = .Item("PGR1")
                mUNC.Total = mUNC.Total + .Item("50B").Total
                .Item("50B").Exento = 0
                .Item("50B").Gravado = .Item("50B").Total - .Item("50B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies 56B into NOGR instead of PGR1, so this amount never reaches the income base used by
    ''' the 51 formulas.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1
                ' Assigns rather than adds, so any earlier NOGR total is replaced by 56B's.
                .Item("NOGR").Total = .Item("56B").Total
                ' Both Exento and Gravado are zeroed, so 56B counts as neither exempt nor gravado.
                .Item("56B").Exento = 0
                .Item("56B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B for concepts 31 and 31A whose Reglamento is 86. Each amount is spread to a
    ''' monthly share and added to a base monthly salary. The rise in ISPT that this share causes
    ''' gives a rate per unit, and that rate is applied to the whole amount. The results for both
    ''' concepts are summed into 51B.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mSUELDO As Double
        Dim mSUELDO_PROYECTADO As Double
        Dim mPROYECCION As Double
        Dim mDIAS As Integer
        Dim mIMP_1, mIMP_2 As Double
        Dim mFACTOR As Double
        Dim mINMR As Double
        Dim mSDIARIO As Double

        Dim mIMPUESTOS1 As New CLS_IMPUESTOS
        Dim mIMPUESTOS2 As New CLS_IMPUESTOS
        Dim mIMPUESTOS_P As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS

                ' Month length comes from the calendar month of the period's FechaInicial, not
                ' from the period's own day count.
                mDIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Example: SueldoDiario 400 in a 30-day month gives a base of 12000.
                mSUELDO = mTRABAJADOR.SueldoDiario * mDIAS
                mIMP_1 = 0

                ' This baseline ISPT, computed once, is the reference for both concepts below.
                mIMPUESTOS1.CalculoReglamento113_(mSUELDO)
                '/IMPUESTOS POR PTU REPARTIDO
                If .Item("31").Reglamento = 86 Then
                    ' For 31, only the part not covered by EX31 is taxed here. For 31A, below, the
                    ' full Total is used.
                    mPROYECCION = .Item("31").Total - .Item("EX31").Total
                    ' Spreads the yearly amount into a monthly share: 36500 / 365 * 30.4 = 3040.
                    mINMR = mPROYECCION / 365 * 30.4
                    mSUELDO_PROYECTADO = mSUELDO + mINMR
                    mIMPUESTOS2.CalculoReglamento113_(mSUELDO_PROYECTADO)
                    ' The extra ISPT caused only by adding the monthly share to the base salary.
                    mIMP_2 = mIMPUESTOS2.ISPT - mIMPUESTOS1.ISPT
                    ' The guard avoids dividing by zero when the amount is zero; that concept then
                    ' adds nothing.
                    If mINMR <> 0 Then
                        ' Example: if ISPT rises by 304 on a share of 3040, the factor is 0.1, and
                        ' 36500 * 0.1 = 3650 is added.
                        mFACTOR = mIMP_2 / mINMR
                        mIMP_1 = mIMP_1 + mPROYECCION * mFACTOR
                    Else
                        mIMP_1 = mIMP_1 + 0
                    End If
                Else
                    mIMP_1 = mIMP_1 + 0
                End If

                If .Item("31A").Reglamento = 86 Then
                    mPROYECCION = .Item("31A").Total
                    mINMR = mPROYECCION / 365 * 30.4
                    mSUELDO_PROYECTADO = mSUELDO + mINMR
                    ' Reuses mIMPUESTOS2; its ISPT is read immediately after this recalculation
                    ' for 31A.
                    mIMPUESTOS2.CalculoReglamento113_(mSUELDO_PROYECTADO)
                    mIMP_2 = mIMPUESTOS2.ISPT - mIMPUESTOS1.ISPT
                    If mINMR <> 0 Then
                        mFACTOR = mIMP_2 / mINMR
                        mIMP_1 = mIMP_1 + mPROYECCION * mFACTOR
                    Else
                        mIMP_1 = mIMP_1 + 0
                    End If
                Else
                    mIMP_1 = mIMP_1 + 0
                End If

                ' Overwrites 51B rather than adding to it. When neither concept has Reglamento 86,
                ' the result is 0.
                .Item("51B").Total = mIMP_1

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Simplest 51 variant: it taxes PGR1 as it stands, using the period's named Tabla_Ispt, with
    ''' no projection, no day proration and no subtraction of monthly accumulations.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mSUELDO_NETO As Double
        Dim mIMP As Double
        With mTRABAJADOR
            Try
                With mPERIODO
                    With mCONCEPTOS

                        mSUELDO_NETO = .Item("PGR1").Total
                        mIMP = 0 : Dim mSUB As Double = 0

                        ' A zero or negative base leaves both IMP1 and CRED at 0.
                        If mSUELDO_NETO > 0 Then
                            mIMP = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mSUELDO_NETO)
                            mSUB = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mSUELDO_NETO)
                        End If
                        .Item("IMP1").Total = mIMP
                        .Item("CRED").Total = mSUB


                        ' Example: IMP1 800 and CRED 300 give 51 = 500 and 51A = 0. IMP1 200 and
                        ' CRED 350 give 51A = -150 and 51 = 0. A result of exactly zero touches
                        ' neither concept, so both keep their earlier totals.
                        Dim mRESULTADO_MENSUAL As Double = .Item("IMP1").Total - .Item("CRED").Total

                        If mRESULTADO_MENSUAL > 0 Then
                            .Item("51").Total = mRESULTADO_MENSUAL
                            .Item("51A").Total = 0
                        Else
                            If mRESULTADO_MENSUAL < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = mRESULTADO_MENSUAL
                            End If
                        End If

                        ' A captured 51 clears 51A and takes its first nonzero capture. If all
                        ' captures are zero, 51 keeps the computed value.
                        If .Item("51").Capturado Then
                            .Item("51A").Total = 0
                            If .Item("51").Cap1 <> 0 Then
                                .Item("51").Total = .Item("51").Cap1
                            ElseIf .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            ElseIf .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                        End If
                        ' Checked after 51, so if both are flagged as captured, 51A wins and 51
                        ' ends at 0.
                        If .Item("51A").Capturado Then
                            .Item("51").Total = 0
                            If .Item("51A").Cap1 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap1
                            ElseIf .Item("51A").Cap2 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap2
                            ElseIf .Item("51A").Cap3 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap3
                            End If
                        End If
                    End With
                End With

            Catch ex As Exception
                ' The worker's Clave is included in the message so the failing employee can be
                ' identified.
                MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Projects PGR1 to a monthly base and computes IMP1 and CRED from the 113 and 115 rows. It
    ''' then takes this period's share in one of two ways. At month end, or once the month's days
    ''' overflow, it subtracts what the month has already accumulated. Otherwise it scales back by
    ''' the days in this period. Finally, it splits the difference into 51 or 51A.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim mIMP, mSUB, mCRE As Double
        Dim mDIAS As Double, mPERIODO_DIAS As Integer
        Dim mPERIODO_DIAS_MES As Integer
        Dim mPERIODO_DIAS_FALTANTES As Double

        Dim mDIAS_ACUM As Double
        Dim mDIAS_ACUM_MENSUAL As Double

        Dim mRED_01 As Double
        Dim mISPT_MENSUAL As Double

        With mTRABAJADOR
            Try
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS

                            ' DiasProyecta is the projection divisor. If it were 0, the Double
                            ' divisions at the projection and proration steps would give Infinity
                            ' or NaN, not an exception.
                            mDIAS = gPARAMS02.DiasProyecta
                            mPERIODO_DIAS = mPERIODO.Dias
                            ' Days in the month by category: first letter S means 7 per sequence,
                            ' otherwise 15. Four sequences give 28 days; two give 30.
                            mPERIODO_DIAS_MES = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7 * mPERIODO.SecuenciasMes, 15 * mPERIODO.SecuenciasMes)
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then mPERIODO_DIAS = mPERIODO_DIAS + 1
                            '************************************************  DIAS VIGENTES
                            mDIAS_ACUM = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("DIASX").Total
                            mDIAS_ACUM = mDIAS_ACUM - .Item("DAUS").Total
                            mDIAS_ACUM = mDIAS_ACUM - .Item("DINCAP").Total
                            ' The same day count taken from the month's accumulations of earlier
                            ' periods.
                            mDIAS_ACUM_MENSUAL = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DFXV").AcumuladoMensual + mANUALES.Item("DIASX").AcumuladoMensual
                            mDIAS_ACUM_MENSUAL = mDIAS_ACUM_MENSUAL - mANUALES.Item("DAUS").AcumuladoMensual
                            mDIAS_ACUM_MENSUAL = mDIAS_ACUM_MENSUAL - mANUALES.Item("DINCAP").AcumuladoMensual

                            mPERIODO_DIAS_FALTANTES = mDIAS_ACUM + mDIAS_ACUM_MENSUAL
                            If mPERIODO_DIAS_FALTANTES > mPERIODO_DIAS_MES Then mPERIODO_DIAS_FALTANTES = mPERIODO_DIAS_MES
                            ' All five outputs are reset first, so a worker with no pay or no days
                            ' ends with every one at 0.
                            .Item("IMP1").Total = 0
                            .Item("SUBS").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0

                            ' Both conditions are always evaluated (And, not AndAlso). A zero-day
                            ' period skips the tables entirely.
                            If .Item("PGR1").Total > 0 And mDIAS_ACUM > 0 Then

                                'PROYECTAR
                                If mPERIODO.IsMesFin Then
                                    mISPT_MENSUAL = IIf(mDIAS_ACUM > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total), 0)
                                Else
                                    If (mDIAS_ACUM + mDIAS_ACUM_MENSUAL) > mPERIODO_DIAS_MES Then
                                        mISPT_MENSUAL = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                                    Else
                                        mISPT_MENSUAL = IIf(mDIAS_ACUM > 0, .Item("PGR1").Total / mDIAS_ACUM * mDIAS, 0)
                                    End If
                                End If

                                ' A captured PGR1 replaces both the period total and the base with
                                ' its first nonzero capture. That figure is then treated as the
                                ' monthly base without projection.
                                If .Item("PGR1").Cap1 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    mISPT_MENSUAL = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap2 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap2
                                    mISPT_MENSUAL = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap3 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap3
                                    mISPT_MENSUAL = .Item("PGR1").Total
                                End If


                                Dim mTab_Impuestos113 As CLS_TABLAS_IMPUESTOS
                                Dim mTab_Impuestos114 As CLS_TABLAS_IMPUESTOS
                                Dim mTab_Impuestos115 As CLS_TABLAS_IMPUESTOS
                                Dim mLI As Double
                                Dim mFACTOR, mCUOTA_FIJA, mEXCEDENTE As Double
                                Dim mSUBSIDIO_CUOTA_FIJA As Double

                                ' Each row is chosen by the monthly base, so the bracket depends
                                ' on the projection above.
                                mTab_Impuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mISPT_MENSUAL)
                                mTab_Impuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mISPT_MENSUAL)
                                mTab_Impuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mISPT_MENSUAL)
                                mLI = mTab_Impuestos113.LimiteInferior
                                mIMP = mTab_Impuestos113.CuotaFija
                                mEXCEDENTE = mTab_Impuestos113.Excedente / 100
                                ' Example: base 13028.57, LimiteInferior 10000, Excedente 21.36
                                ' and CuotaFija 1000 give 3028.57 * 0.2136 + 1000 ≈ 1646.90.
                                mRED_01 = (mISPT_MENSUAL - mLI) * mEXCEDENTE + mIMP
                                mFACTOR = mRED_01

                                ' Reduces the monthly amount to this period. It either subtracts
                                ' the IMP1 already accumulated this month, or, mid-month, scales
                                ' it: 1646.90 / 30.4 * 7 ≈ 379.22.
                                If mPERIODO.IsMesFin Then
                                    mRED_01 = mRED_01 - mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    If (mDIAS_ACUM + mDIAS_ACUM_MENSUAL) > mPERIODO_DIAS_MES Then
                                        mRED_01 = mRED_01 - mANUALES.Item("IMP1").AcumuladoMensual
                                    Else
                                        mRED_01 = (mRED_01 / mDIAS) * mDIAS_ACUM
                                    End If
                                End If
                                .Item("IMP1").Total = mRED_01
                                ' Only Cap1 is used here, even when it is zero.
                                If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1

                                .Item("SUBS").Total = 0

                                ' The credit follows the same reduction rules as IMP1, starting
                                ' from the 115 row's CuotaFija.
                                mCRE = mTab_Impuestos115.CuotaFija
                                mSUBSIDIO_CUOTA_FIJA = mCRE

                                If mPERIODO.IsMesFin Then
                                    mCRE = mCRE - mANUALES.Item("CRED").AcumuladoMensual
                                Else
                                    If (mDIAS_ACUM + mDIAS_ACUM_MENSUAL) > mPERIODO_DIAS_MES Then
                                        mCRE = mCRE - mANUALES.Item("CRED").AcumuladoMensual
                                    Else
                                        mCRE = (mCRE / mDIAS) * mDIAS_ACUM
                                    End If
                                End If
                                .Item("CRED").Total = mCRE
                                If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1
                            Else
                                .Item("IMP1").Total = 0
                                .Item("SUBS").Total = 0
                                .Item("CRED").Total = 0
                            End If

                            ' Same split as in the table-based variant: positive goes to 51,
                            ' negative to 51A, and zero leaves both at the 0 set earlier.
                            Dim mRESULTADO_MENSUAL As Double = .Item("IMP1").Total - .Item("CRED").Total

                            If mRESULTADO_MENSUAL > 0 Then
                                .Item("51").Total = mRESULTADO_MENSUAL
                                .Item("51A").Total = 0
                            Else
                                If mRESULTADO_MENSUAL < 0 Then
                                    .Item("51").Total = 0
                                    .Item("51A").Total = mRESULTADO_MENSUAL
                                End If
                            End If


                            ' Capture overrides run last, so they beat every computed value; when
                            ' both 51 and 51A are flagged, 51A wins.
                            If .Item("51").Capturado Then
                                .Item("51A").Total = 0
                                If .Item("51").Cap1 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf .Item("51").Cap2 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf .Item("51").Cap3 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If
                            End If
                            If .Item("51A").Capturado Then
                                .Item("51").Total = 0
                                If .Item("51A").Cap1 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap1
                                ElseIf .Item("51A").Cap2 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap2
                                ElseIf .Item("51A").Cap3 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap3
                                End If
                            End If
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Builds the monthly base from this period's PGR1, plus the month's accumulated PGR1, plus
    ''' SueldoDiario times the days still to come in the month. It computes the full-month IMP1 and
    ''' CRED, minus what earlier periods already took. The balance goes to 51 or 51A, prorated by
    ''' days worked at month end.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim mIMP, mCRE As Double
        Dim mINMR As Integer
        Dim mSUMA_DIAS_TRABAJADOS As Integer
        Dim mDIAS_MES As Integer, mDIAS_DEL_MES_TRABAJADOS As Integer, mDIAS_MES_FALTANTES As Integer
        Dim mISPT_MENSUAL As Double
        With mPERIODO
            Try
                ' Sequences left in the month, including the current one. With SecuenciasMes 4 and
                ' SecuenciaActual 2, this is 3. It is floored at 1.
                Dim mDIAS_MES_TOTAL As Integer = .SecuenciasMes - .SecuenciaActual + 1
                If mDIAS_MES_TOTAL <= 0 Then mDIAS_MES_TOTAL = 1

                mSUMA_DIAS_TRABAJADOS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DVAC").Total
                mDIAS_DEL_MES_TRABAJADOS = mSUMA_DIAS_TRABAJADOS + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                ' For TipoNomina other than "6", a period is 7 days when SEMANAL and 15 otherwise.
                ' For "6", the days worked this period are used.
                mDIAS_MES = IIf(.TipoNomina.ToString.Trim <> "6", IIf(.Categoria = "SEMANAL", 7, 15), mSUMA_DIAS_TRABAJADOS)
                ' Days still to come, excluding the current period; zero at month end. Example: 3
                ' remaining weekly sequences give 21 - 7 = 14.
                mDIAS_MES_FALTANTES = IIf(.IsMesFin, 0, mDIAS_MES_TOTAL * mDIAS_MES)
                If mDIAS_MES_FALTANTES > 0 Then mDIAS_MES_FALTANTES = mDIAS_MES_FALTANTES - mDIAS_MES

                ' Full-month days, such as 4 * 7 = 28. They are used only as the month-end divisor
                ' for proration.
                mINMR = (.SecuenciasMes * IIf(.Categoria = "SEMANAL", 7, 15))


                ' A captured PGR1 is taken as the whole monthly base, so no accumulation or
                ' projection is added.
                If mCONCEPTOS.Item("PGR1").Capturado Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                    mISPT_MENSUAL = mCONCEPTOS.Item("PGR1").Total
                Else

                    ' Example: PGR1 3000, accumulated 3000 and SueldoDiario 400 * 14 give a base
                    ' of 11600.
                    mISPT_MENSUAL = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * mDIAS_MES_FALTANTES)

                End If

                ' The tables are consulted only when this period has positive income; otherwise
                ' IMP1, CRED and SUBS are zeroed.
                If mCONCEPTOS.Item("PGR1").Total > 0 Then
                    Dim mTab_Impuestos113 As CLS_TABLAS_IMPUESTOS
                    Dim mTab_Impuestos114 As CLS_TABLAS_IMPUESTOS
                    Dim mTab_Impuestos115 As CLS_TABLAS_IMPUESTOS
                    Dim mLI As Double
                    Dim mEXCEDENTE As Double

                    mTab_Impuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mISPT_MENSUAL)
                    mTab_Impuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mISPT_MENSUAL)
                    mTab_Impuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mISPT_MENSUAL)

                    If mCONCEPTOS.Item("IMP1").Capturado Then
                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                    Else
                        mLI = mTab_Impuestos113.LimiteInferior
                        mIMP = mTab_Impuestos113.CuotaFija
                        mEXCEDENTE = mTab_Impuestos113.Excedente / 100
                        Dim mRED_01 As Double = (mISPT_MENSUAL - mLI) * mEXCEDENTE + mIMP

                        ' Each period takes the full-month amount minus what the month has already
                        ' recorded, so the last period settles the month.
                        mCONCEPTOS.Item("IMP1").Total = mRED_01 - mANUALES.Item("IMP1").AcumuladoMensual
                    End If


                    If mCONCEPTOS.Item("CRED").Capturado Then
                        mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                    Else
                        mCRE = mTab_Impuestos115.CuotaFija
                        ' The credit is also the full-month CuotaFija minus the credit already
                        ' granted this month.
                        mCONCEPTOS.Item("CRED").Total = mCRE - mANUALES.Item("CRED").AcumuladoMensual
                    End If
                Else
                    mCONCEPTOS.Item("IMP1").Total = 0
                    mCONCEPTOS.Item("CRED").Total = 0
                    mCONCEPTOS.Item("SUBS").Total = 0
                End If

                Dim mRESULTADO_MENSUAL As Double = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

                If mRESULTADO_MENSUAL > 0 Then
                    ' Mid-month, the accumulated 51A is subtracted. When that accumulation is
                    ' negative, as the values this method writes to 51A are, 51 grows by that
                    ' amount.
                    If Not mPERIODO.IsMesFin Then
                        mCONCEPTOS.Item("51").Total = mRESULTADO_MENSUAL - mANUALES.Item("51A").AcumuladoMensual
                    Else
                        ' At month end, the result is prorated by the days worked in the month
                        ' less absences, over the full-month days. Example: 500 / 28 * (28 - 2) ≈
                        ' 464.29.
                        mCONCEPTOS.Item("51").Total = ((mRESULTADO_MENSUAL - mANUALES.Item("51A").AcumuladoMensual) / mINMR) * (mDIAS_DEL_MES_TRABAJADOS - mCONCEPTOS.Item("DAUS").Total)
                    End If
                    mCONCEPTOS.Item("51A").Total = 0
                Else
                    If mRESULTADO_MENSUAL < 0 Then

                        If Not mPERIODO.IsMesFin Then
                            ' Mid-month, a negative result is kept whole, except for TipoNomina
                            ' "6". There it is scaled by (days - DAUS) / days, and it is 0 when no
                            ' days were worked.
                            If .TipoNomina.ToString.Trim <> "6" Then
                                mCONCEPTOS.Item("51A").Total = mRESULTADO_MENSUAL 'se retiene todo
                            Else
                                'Integradores

                                mCONCEPTOS.Item("51A").Total = If(mSUMA_DIAS_TRABAJADOS > 0, (mRESULTADO_MENSUAL / mSUMA_DIAS_TRABAJADOS) * (mSUMA_DIAS_TRABAJADOS - mCONCEPTOS.Item("DAUS").Total), 0)


                            End If
                        Else
                            ' At month end, a negative result is prorated the same way as a
                            ' positive one, over the full-month days.
                            mCONCEPTOS.Item("51A").Total = ((mRESULTADO_MENSUAL) / mINMR) * (mDIAS_DEL_MES_TRABAJADOS - mCONCEPTOS.Item("DAUS").Total)
                        End If
                        mCONCEPTOS.Item("51").Total = 0
                    End If
                End If

                ' Same override order as the other variants: 51 first, then 51A, which wins if
                ' both are captured.
                If mCONCEPTOS.Item("51").Capturado Then
                    If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                    ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                    ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                    End If
                    mCONCEPTOS.Item("51A").Total = 0
                End If
                If mCONCEPTOS.Item("51A").Capturado Then
                    If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                    ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                    ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                    End If
                    mCONCEPTOS.Item("51").Total = 0
                End If
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End With

    End Function


    ''' <summary>
    ''' Variant of the projecting formula that prorates IMP1 and CRED by this period's share of the
    ''' remaining days. When the credit row has no CuotaFija, it reverses the credits already
    ''' granted. Mid-month, it never leaves a negative 51A, because it equalises CRED with IMP1
    ''' instead.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim mIMP, mCRE As Double
        Dim mDIAS_MES As Integer, mDIAS_MES_FALTANTES As Double
        Dim mISPT_MENSUAL As Double
        Dim mSUMA_DIAS_TOTAL_TRABAJADOS As Double
        Dim mSUMA_DIAS_TOTAL_TRABAJADOS_MES As Integer

        Dim mSUMA_DIAS_TRABAJADOS As Integer

        With mPERIODO
            Try
                '/---MES DE IMPUESTO SUBSIDIO
                Dim mDIAS_MES_TOTAL As Double = .SecuenciasMes - .SecuenciaActual + 1
                If mDIAS_MES_TOTAL <= 0 Then mDIAS_MES_TOTAL = 1
                ' There is no TipoNomina check here: SEMANAL means 7 days and any other category
                ' means 15.
                mDIAS_MES = IIf(.Categoria = "SEMANAL", 7, 15)
                mDIAS_MES_FALTANTES = IIf(.IsMesFin, 0, mDIAS_MES_TOTAL * mDIAS_MES)
                If mDIAS_MES_FALTANTES > 0 Then mDIAS_MES_FALTANTES = mDIAS_MES_FALTANTES - mDIAS_MES
                ' Days from the current period to month end, such as 3 * 7 = 21; 0 at month end.
                ' Used only as a divisor in the branches that are not month end.
                mSUMA_DIAS_TOTAL_TRABAJADOS = IIf(.IsMesFin, 0, mDIAS_MES_TOTAL * mDIAS_MES)
                ' Full-month days, used at month end to prorate a negative 51A.
                mSUMA_DIAS_TOTAL_TRABAJADOS_MES = (.SecuenciasMes * mDIAS_MES)

                ' Days worked this period; the next line adds earlier accumulations to get the
                ' month's total.
                Dim mSUMATORIA_DIAS_MES As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DVAC").Total
                mSUMA_DIAS_TRABAJADOS = mSUMATORIA_DIAS_MES + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                If mCONCEPTOS.Item("PGR1").Capturado Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                    mISPT_MENSUAL = mCONCEPTOS.Item("PGR1").Total
                Else
                    ' The monthly base is this period's PGR1, plus accumulated PGR1, plus pay for
                    ' the days still to come, as in the plain projecting variant.
                    mISPT_MENSUAL = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * mDIAS_MES_FALTANTES)
                End If
                If mCONCEPTOS.Item("PGR1").Total > 0 Then
                    Dim mTab_Impuestos113 As CLS_TABLAS_IMPUESTOS
                    Dim mTab_Impuestos114 As CLS_TABLAS_IMPUESTOS
                    Dim mTab_Impuestos115 As CLS_TABLAS_IMPUESTOS
                    Dim mLI As Double
                    Dim mEXCEDENTE As Double
                    mTab_Impuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mISPT_MENSUAL)
                    mTab_Impuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mISPT_MENSUAL)
                    mTab_Impuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mISPT_MENSUAL)
                    If mCONCEPTOS.Item("IMP1").Capturado Then
                        mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                    Else
                        mLI = mTab_Impuestos113.LimiteInferior
                        mIMP = mTab_Impuestos113.CuotaFija
                        mEXCEDENTE = mTab_Impuestos113.Excedente / 100
                        Dim mRED_01 As Double = (mISPT_MENSUAL - mLI) * mEXCEDENTE + mIMP
                        ' Only SEMANAL and QUINCENAL set IMP1 here. For any other category, IMP1
                        ' keeps its earlier value. The zero-days guard gives 0 when neither the
                        ' month nor the period has recorded days.
                        If .Categoria = "SEMANAL" Then
                            If .IsMesFin Then
                                If mSUMA_DIAS_TRABAJADOS + mSUMATORIA_DIAS_MES = 0 Then
                                    mCONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    mCONCEPTOS.Item("IMP1").Total = mRED_01 - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If mSUMA_DIAS_TRABAJADOS + mSUMATORIA_DIAS_MES = 0 Then
                                    mCONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    ' Mid-month SEMANAL: the amount still owed for the month is
                                    ' spread over the remaining days. Example: (1646.90 - 380) /
                                    ' 21 * 7 ≈ 422.30.
                                    mCONCEPTOS.Item("IMP1").Total = ((mRED_01 - mANUALES.Item("IMP1").AcumuladoMensual) / mSUMA_DIAS_TOTAL_TRABAJADOS) * mSUMATORIA_DIAS_MES
                                End If
                            End If
                        End If
                        If .Categoria = "QUINCENAL" Then
                            If .IsMesFin Then
                                If mSUMA_DIAS_TRABAJADOS + mSUMATORIA_DIAS_MES = 0 Then
                                    mCONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    mCONCEPTOS.Item("IMP1").Total = mRED_01 - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If mSUMA_DIAS_TRABAJADOS + mSUMATORIA_DIAS_MES = 0 Then
                                    mCONCEPTOS.Item("IMP1").Total = 0
                                Else
                                    ' Mid-month QUINCENAL does not subtract the accumulated IMP1.
                                    ' Example: 1646.90 / 30 * 15 = 823.45.
                                    mCONCEPTOS.Item("IMP1").Total = (mRED_01 / mSUMA_DIAS_TOTAL_TRABAJADOS) * mSUMATORIA_DIAS_MES
                                End If
                            End If
                        End If

                    End If
                    If mCONCEPTOS.Item("CRED").Capturado Then
                        mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                    Else
                        mCRE = mTab_Impuestos115.CuotaFija
                        ' A positive credit is prorated with the same category and month-end rules
                        ' as IMP1.
                        If mCRE > 0 Then
                            If .Categoria = "SEMANAL" Then
                                If .IsMesFin Then
                                    If mSUMA_DIAS_TRABAJADOS + mSUMATORIA_DIAS_MES = 0 Then
                                        mCONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        mCONCEPTOS.Item("CRED").Total = mCRE - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If mSUMA_DIAS_TRABAJADOS + mSUMATORIA_DIAS_MES = 0 Then
                                        mCONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        mCONCEPTOS.Item("CRED").Total = ((mCRE - mANUALES.Item("CRED").AcumuladoMensual) / mSUMA_DIAS_TOTAL_TRABAJADOS) * mSUMATORIA_DIAS_MES
                                    End If
                                End If
                            End If
                            If .Categoria = "QUINCENAL" Then
                                If .IsMesFin Then
                                    If mSUMA_DIAS_TRABAJADOS + mSUMATORIA_DIAS_MES = 0 Then
                                        mCONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        mCONCEPTOS.Item("CRED").Total = mCRE - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If mSUMA_DIAS_TRABAJADOS + mSUMATORIA_DIAS_MES = 0 Then
                                        mCONCEPTOS.Item("CRED").Total = 0
                                    Else
                                        mCONCEPTOS.Item("CRED").Total = (mCRE / mSUMA_DIAS_TOTAL_TRABAJADOS) * mSUMATORIA_DIAS_MES
                                    End If
                                End If

                            End If
                        Else
                            ' With no credit in the row, any positive credit already accumulated
                            ' this month is reversed. An accumulation of 200 gives CRED -200.
                            mCONCEPTOS.Item("CRED").Total = 0
                            If mANUALES.Item("CRED").AcumuladoMensual > 0 Then
                                mCONCEPTOS.Item("CRED").Total = mANUALES.Item("CRED").AcumuladoMensual * -1
                            End If
                        End If

                    End If
                Else
                    mCONCEPTOS.Item("IMP1").Total = 0
                    mCONCEPTOS.Item("CRED").Total = 0
                End If

                ' Splits the difference as in the other variants before the adjustments that
                ' follow.
                Dim mRESULTADO_MENSUAL As Double = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

                If mRESULTADO_MENSUAL > 0 Then
                    mCONCEPTOS.Item("51").Total = mRESULTADO_MENSUAL
                    mCONCEPTOS.Item("51A").Total = 0
                Else
                    If mRESULTADO_MENSUAL < 0 Then
                        mCONCEPTOS.Item("51").Total = 0
                        mCONCEPTOS.Item("51A").Total = mRESULTADO_MENSUAL
                    End If
                End If

                ' Mid-month, a negative balance is not paid: both results are cleared, and CRED is
                ' set to IMP1, so their difference is 0.
                If Not mPERIODO.IsMesFin And mCONCEPTOS.Item("51A").Total <> 0 Then
                    mCONCEPTOS.Item("51").Total = 0
                    mCONCEPTOS.Item("51A").Total = 0
                    mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("IMP1").Total
                End If
                ' At month end, a negative 51A is prorated by accumulated DVIG and SEPD plus this
                ' period's days, over the full-month days. Example: -150 / 28 * 21 = -112.50.
                If mPERIODO.IsMesFin And mCONCEPTOS.Item("51A").Total < 0 Then
                    mCONCEPTOS.Item("51A").Total = (mCONCEPTOS.Item("51A").Total / mSUMA_DIAS_TOTAL_TRABAJADOS_MES) * (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mSUMATORIA_DIAS_MES)
                End If
                ' Captures override last; as in the other variants, 51A beats 51 when both are
                ' flagged.
                If mCONCEPTOS.Item("51").Capturado Then
                    If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                    ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                    ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                        mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                    End If
                    mCONCEPTOS.Item("51A").Total = 0
                End If
                If mCONCEPTOS.Item("51A").Capturado Then
                    If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                    ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                    ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                        mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                    End If
                    mCONCEPTOS.Item("51").Total = 0
                End If
            Catch ex As Exception
                ' The worker's Clave identifies the employee in the error message; totals written
                ' before the failure remain.
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End With

    End Function
#End Region

End Class
