' Computes deduction amounts and absence day counts for one worker in one payroll period, writing
' results into the concept collection passed in. Each function looks up concepts by code, reads
' captured values (Cap1 to Cap3, Capturado) and stores Total, and some also store Cap1. All
' functions share the same collection, so some depend on earlier results. The housing insurance
' charge reads concept 56's Total, and the adjustment and rounding functions rewrite TOTA or CHEQ
' and add to DEDU, so those concepts must be computed first. Any exception is shown in a message
' box and swallowed, leaving the collection only as far as it was updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_RESIDENCIAL : Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as Total; for example Cap1 = 0, Cap2 = 150,
    ''' Cap3 = 80 gives 150. When all three are zero, no branch runs and Total keeps whatever value
    ''' it already had.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            mTC = mCONCEPTOS

            If (mTC.Item("65").Cap1 <> 0) Then
                mTC.Item("65").Total = mTC.Item("65").Cap1
            ElseIf (mTC.Item("65").Cap2 <> 0) Then
                mTC.Item("65").Total = mTC.Item("65").Cap2
            ElseIf (mTC.Item("65").Cap3 <> 0) Then
                mTC.Item("65").Total = mTC.Item("65").Cap3
            End If
        Catch ex As Exception
            ' The error is reported and swallowed, so the caller carries on with concept 65 as it
            ' stood; the same pattern closes every function here.
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when concept 65A is marked as captured; otherwise Total is left untouched. When
    ''' captured, Total becomes Cap1, and the explicit zero branch yields the same value Cap1 would.
    ''' </summary>
    Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            mTC = mCONCEPTOS
            If mTC.Item("65A").Capturado Then
                If (mTC.Item("65A").Cap1 <> 0) Then
                    mTC.Item("65A").Total = mTC.Item("65A").Cap1
                Else
                    mTC.Item("65A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 multiplied by the worker's daily salary plus Cap2 as a fixed amount; for
    ''' example Cap1 = 3, SueldoDiario = 250 and Cap2 = 100 give 850. Negative captures flow
    ''' straight through, and no Capturado check is made.
    ''' </summary>
    Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            mTC = mCONCEPTOS
            mTC.Item("65B").Total = (mTC.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario) + mTC.Item("65B").Cap2
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total unconditionally, so a zero Cap1 clears any earlier Total; concepts
    ''' 65E, 69, 73, 85 and 86 below follow the same rule.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            mTC = mCONCEPTOS
            mTC.Item("65C").Total = mTC.Item("65C").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            mTC = mCONCEPTOS
            mTC.Item("65E").Total = mTC.Item("65E").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges concept 66 only when concept 56 already has a non-zero Total in this collection, so
    ''' 56 must be computed earlier in the run. A captured value wins, using the first non-zero of
    ''' Cap1 to Cap3. Otherwise the charge is based on gPARAMS02.PolizaSeguroInfonavit and on what
    ''' the annual collection mANUALES has accumulated for 66 in the current bimester.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTC, mTcMan As CLS_COLLECTION_CONCEPTOS
        Try
            mTC = mCONCEPTOS
            mTcMan = mANUALES
            ' If concept 56 is zero, the final else branch forces 66 to zero even when a value was
            ' captured.
            If mTC.Item("56").Total <> 0 Then
                If mTC.Item("66").Capturado Then
                    If mTC.Item("66").Cap1 <> 0 Then
                        mTC.Item("66").Total = mTC.Item("66").Cap1
                    Else
                        If mTC.Item("66").Cap2 <> 0 Then
                            mTC.Item("66").Total = mTC.Item("66").Cap2
                        Else
                            If mTC.Item("66").Cap3 <> 0 Then
                                mTC.Item("66").Total = mTC.Item("66").Cap3
                            Else
                                ' Reached only when all three captures are zero, so this sets
                                ' Total to zero.
                                mTC.Item("66").Total = mTC.Item("66").Cap1
                            End If
                        End If
                    End If
                Else
                    ' Once the bimester's accumulated amount reaches the policy amount, nothing
                    ' more is charged; for example policy 300 with 300 already accumulated gives
                    ' 0.
                    If mTcMan.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If mPERIODO.IsBimestreFin Then
                            ' At bimester end only the remainder is charged: policy 300 with 200
                            ' accumulated gives 100. This test runs first, so a period flagged as
                            ' both end and start takes this branch.
                            mTC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mTcMan.Item("66").AcumuladoBimestral
                        ElseIf mPERIODO.IsBimestreInicio Then
                            ' At bimester start the full policy amount is charged without
                            ' subtracting the accumulated figure: policy 300 with 200 accumulated
                            ' still gives 300.
                            mTC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            ' Periods in the middle of the bimester also charge just the
                            ' remainder, the same formula as the end case.
                            mTC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mTcMan.Item("66").AcumuladoBimestral
                        End If
                    Else
                        mTC.Item("66").Total = 0
                    End If
                End If
            Else
                mTC.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            mTC = mCONCEPTOS
            mTC.Item("69").Total = mTC.Item("69").Cap1
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            mTC = mCONCEPTOS
            mTC.Item("73").Total = mTC.Item("73").Cap1
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            mTC = mCONCEPTOS
            mTC.Item("85").Total = mTC.Item("85").Cap1
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            mTC = mCONCEPTOS
            mTC.Item("86").Total = mTC.Item("86").Cap1
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is replaced by the value from CLS_CONCEPTO.GetSobreGiro for the trimmed worker key, the
    ''' period's current sequence and the period key, discarding any captured amount, and Total
    ''' mirrors it.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            mTC = mCONCEPTOS
            mTC.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
            mTC.Item("99").Total = mTC.Item("99").Cap1
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Truncates the net pay plus the worker's carried-over adjustment to a whole number and moves
    ''' the fractional remainder into AJUS and DEDU. Example: TOTA = 1234.75 and AJUSTE_anterior =
    ''' 0.40 give 1235.15, so TOTA becomes 1235, AJUS 0.15 and DEDU grows by 0.15. Decimal.Truncate
    ''' rounds toward zero, so a negative sum of -10.30 gives -10 and AJUS -0.30.
    ''' </summary>
    Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTC As CLS_COLLECTION_CONCEPTOS

        Try
            mTC = mCONCEPTOS
            Dim mTOTAL As Int32
            ' Payment type is compared after trimming and upper-casing, so " efectivo " counts as
            ' cash; every other value, including empty, adjusts CHEQ instead of TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                ' Convert.ToInt32 throws for sums outside the Int32 range; since this runs before
                ' any assignment, such a failure leaves all four concepts unchanged.
                mTOTAL = Convert.ToInt32(Decimal.Truncate(mTC.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                mTC.Item("AJUS").Total = mTC.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - mTOTAL
                mTC.Item("TOTA").Total = mTOTAL
                ' The new net equals the old net plus the carried adjustment minus AJUS, and
                ' adding AJUS to DEDU records the fraction cut from the net as a deduction.
                mTC.Item("DEDU").Total += mTC.Item("AJUS").Total
            Else
                mTOTAL = Convert.ToInt32(Decimal.Truncate(mTC.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                mTC.Item("AJUS").Total = mTC.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - mTOTAL
                mTC.Item("CHEQ").Total = mTOTAL
                mTC.Item("DEDU").Total += mTC.Item("AJUS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only for cash payments: rounds TOTA to the nearest whole number and records the signed
    ''' difference in REDO and DEDU; other payment types leave all three concepts untouched.
    ''' Example: TOTA = 1234.62 rounds to 1235, so REDO = -0.38 and DEDU drops by 0.38. Math.Round
    ''' defaults to round-half-to-even, so 1234.50 becomes 1234 with REDO 0.50, while 1235.50
    ''' becomes 1236 with REDO -0.50.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTC As CLS_COLLECTION_CONCEPTOS

        Try
            mTC = mCONCEPTOS
            Dim mTOTAL, diferencia As Double
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mTOTAL = System.Math.Round(mTC.Item("TOTA").Total, 0)
                diferencia = mTC.Item("TOTA").Total - mTOTAL
                ' Rounding the difference to two decimals keeps tiny binary floating-point residue
                ' from the subtraction out of REDO.
                diferencia = System.Math.Round(diferencia, 2)
                mTC.Item("REDO").Total = diferencia
                mTC.Item("TOTA").Total = mTOTAL
                mTC.Item("DEDU").Total += mTC.Item("REDO").Total

            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts days of type F unless a value was captured, in which case Cap1 becomes Total. The
    ''' count runs only when gPARAMS02.PagoVigencia is exactly "NO"; for any other setting, Cap1 and
    ''' Total keep their prior values. The window is the period's cut-off dates when
    ''' TipoCorteAusentismo is "A", and otherwise its start and end dates.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                mTC = mCONCEPTOS
                Dim mPRD As CLS_PERIODO = mPERIODO
                Dim mInicialAusentismo As Date
                Dim mFinalAusentismo As Date
                Dim mDias As Integer = 0

                If mTC.Item("DIASF").Capturado Then
                    mTC.Item("DIASF").Total = mTC.Item("DIASF").Cap1

                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mInicialAusentismo = mPRD.FechaCorteInicial
                            mFinalAusentismo = mPRD.FechaCorteFinal
                        Else
                            mInicialAusentismo = mPRD.FechaInicial
                            mFinalAusentismo = mPRD.FechaFinal
                        End If

                        ' A last movement date inside the window moves the window start to it, so
                        ' earlier rows are not counted; for example a window from the 1st to the
                        ' 15th with a last movement on the 10th counts only the 10th to the 15th.
                        If .FechaUltimoMov >= mInicialAusentismo And .FechaUltimoMov <= mFinalAusentismo Then mInicialAusentismo = .FechaUltimoMov

                        ' Single quotes in the worker key are doubled to keep the filter literal
                        ' valid, and both date bounds are inclusive; the day count is the number
                        ' of matching rows.
                        Dim mFilterFaltas As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mInicialAusentismo, "dd/MM/yyyy") & "' and fha194<='" & Format(mFinalAusentismo, "dd/MM/yyyy") & "') and (tipo ='F')"
                        Dim mRows() As DataRow = gdtFALTAS.Select(mFilterFaltas)
                        mDias = mRows.Length
                        ' For payroll type "1" the count is capped at 6, so 8 matching rows give
                        ' 6.
                        If .ClaveTipoNomina.Trim = "1" And mDias > 6 Then mDias = 6
                        mTC.Item("DIASF").Cap1 = mDias
                        mTC.Item("DIASF").Total = mDias
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same counting as the type F count but over gdtAUSENTISMOSc with type PP. Unlike its
    ''' neighbours, it does not check PagoVigencia and applies no cap to the count.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                mTC = mCONCEPTOS
                Dim mPRD As CLS_PERIODO = mPERIODO
                Dim mInicialAusentismo As Date
                Dim mFinalAusentismo As Date
                Dim mDias As Integer = 0

                If mTC.Item("DPXP").Capturado Then
                    mTC.Item("DPXP").Total = mTC.Item("DPXP").Cap1

                Else

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mInicialAusentismo = mPRD.FechaCorteInicial
                        mFinalAusentismo = mPRD.FechaCorteFinal
                    Else
                        mInicialAusentismo = mPRD.FechaInicial
                        mFinalAusentismo = mPRD.FechaFinal
                    End If

                    If .FechaUltimoMov >= mInicialAusentismo And .FechaUltimoMov <= mFinalAusentismo Then mInicialAusentismo = .FechaUltimoMov

                    Dim mFilterFaltas As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mInicialAusentismo, "dd/MM/yyyy") & "' and fha194<='" & Format(mFinalAusentismo, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    Dim mRows() As DataRow = gdtAUSENTISMOSc.Select(mFilterFaltas)
                    mDias = mRows.Length
                    mTC.Item("DPXP").Cap1 = mDias
                    mTC.Item("DPXP").Total = mDias

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                mTC = mCONCEPTOS
                Dim mPRD As CLS_PERIODO = mPERIODO
                Dim mInicialAusentismo As Date
                Dim mFinalAusentismo As Date
                Dim mDias As Integer = 0

                If mTC.Item("DINCAP").Capturado Then
                    mTC.Item("DINCAP").Total = mTC.Item("DINCAP").Cap1

                Else

                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mInicialAusentismo = mPRD.FechaCorteInicial
                            mFinalAusentismo = mPRD.FechaCorteFinal
                        Else
                            mInicialAusentismo = mPRD.FechaInicial
                            mFinalAusentismo = mPRD.FechaFinal
                        End If

                        If .FechaUltimoMov >= mInicialAusentismo And .FechaUltimoMov <= mFinalAusentismo Then mInicialAusentismo = .FechaUltimoMov
                        Dim mFilterFaltas As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mInicialAusentismo, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFinalAusentismo, "dd/MM/yyyy") & "') and (tipo ='I')"
                        Dim mRows() As DataRow = gdtINCAPACIDADES.Select(mFilterFaltas)
                        mDias = mRows.Length
                        ' Unlike the other counters, payroll type "1" with 6 or more rows is set
                        ' to 7: 6 rows give 7, 9 rows give 7, and 5 rows stay 5.
                        If .ClaveTipoNomina.Trim = "1" And mDias >= 6 Then mDias = 7
                        mTC.Item("DINCAP").Cap1 = mDias
                        mTC.Item("DINCAP").Total = mDias
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                mTC = mCONCEPTOS
                Dim mPRD As CLS_PERIODO = mPERIODO
                Dim mInicialAusentismo As Date
                Dim mFinalAusentismo As Date
                Dim mDias As Integer = 0

                If mTC.Item("DIASM").Capturado Then
                    mTC.Item("DIASM").Total = mTC.Item("DIASM").Cap1

                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mInicialAusentismo = mPRD.FechaCorteInicial
                            mFinalAusentismo = mPRD.FechaCorteFinal
                        Else
                            mInicialAusentismo = mPRD.FechaInicial
                            mFinalAusentismo = mPRD.FechaFinal
                        End If

                        If .FechaUltimoMov >= mInicialAusentismo And .FechaUltimoMov <= mFinalAusentismo Then mInicialAusentismo = .FechaUltimoMov
                        Dim mFilterFaltas As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mInicialAusentismo, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFinalAusentismo, "dd/MM/yyyy") & "') and (tipo ='M')"
                        Dim mRows() As DataRow = gdtINCAPACIDADES.Select(mFilterFaltas)
                        mDias = mRows.Length
                        If .ClaveTipoNomina.Trim = "1" And mDias > 6 Then mDias = 6
                        mTC.Item("DIASM").Cap1 = mDias
                        mTC.Item("DIASM").Total = mDias

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity rows of type T the same way, capped at 6 for payroll type "1"; a captured
    ''' value still takes priority.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                mTC = mCONCEPTOS
                Dim mPRD As CLS_PERIODO = mPERIODO
                Dim mInicialAusentismo As Date
                Dim mFinalAusentismo As Date
                Dim mDias As Integer = 0

                If mTC.Item("DIAST").Capturado Then

                    mTC.Item("DIAST").Total = mTC.Item("DIAST").Cap1

                Else

                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mInicialAusentismo = mPRD.FechaCorteInicial
                            mFinalAusentismo = mPRD.FechaCorteFinal
                        Else
                            mInicialAusentismo = mPRD.FechaInicial
                            mFinalAusentismo = mPRD.FechaFinal
                        End If

                        If .FechaUltimoMov >= mInicialAusentismo And .FechaUltimoMov <= mFinalAusentismo Then mInicialAusentismo = .FechaUltimoMov
                        Dim mFilterFaltas As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mInicialAusentismo, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFinalAusentismo, "dd/MM/yyyy") & "') and (tipo ='T')"
                        Dim mRows() As DataRow = gdtINCAPACIDADES.Select(mFilterFaltas)
                        mDias = mRows.Length
                        If .ClaveTipoNomina.Trim = "1" And mDias > 6 Then mDias = 6
                        mTC.Item("DIAST").Cap1 = mDias
                        mTC.Item("DIAST").Total = mDias
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type O in gdtFALTAS using the absence cut-off setting and the same window,
    ''' start adjustment and cap of 6 as the type F count.
    ''' </summary>
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTC As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
                mTC = mCONCEPTOS
                Dim mPRD As CLS_PERIODO = mPERIODO
                Dim mInicialAusentismo As Date
                Dim mFinalAusentismo As Date
                Dim mDias As Integer = 0

                If mTC.Item("DIASO").Capturado Then
                    mTC.Item("DIASO").Total = mTC.Item("DIASO").Cap1

                Else

                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mInicialAusentismo = mPRD.FechaCorteInicial
                            mFinalAusentismo = mPRD.FechaCorteFinal
                        Else
                            mInicialAusentismo = mPRD.FechaInicial
                            mFinalAusentismo = mPRD.FechaFinal
                        End If

                        If .FechaUltimoMov >= mInicialAusentismo And .FechaUltimoMov <= mFinalAusentismo Then mInicialAusentismo = .FechaUltimoMov
                        Dim mFilterFaltas As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mInicialAusentismo, "dd/MM/yyyy") & "' and fha194<='" & Format(mFinalAusentismo, "dd/MM/yyyy") & "') and (tipo ='O')"
                        Dim mRows() As DataRow = gdtFALTAS.Select(mFilterFaltas)
                        mDias = mRows.Length
                        If .ClaveTipoNomina.Trim = "1" And mDias > 6 Then mDias = 6
                        mTC.Item("DIASO").Cap1 = mDias
                        mTC.Item("DIASO").Total = mDias

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

End Class
End Namespace
