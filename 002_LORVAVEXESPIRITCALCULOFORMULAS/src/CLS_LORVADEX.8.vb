' Computes payroll provisions, gross and deduction totals, net-pay routing, exempt and taxable
' splits and a payroll-based charge for one worker, each method writing its result into one entry
' of the shared concept collection keyed by code. Every method reads Totals that other methods
' must already have filled, so call order matters: DAUS before PINFP and SAR, DVIG/DVAC/DPEND
' before the provisions, PERC and DEDU before any net-pay method, EXEN before the exempt split,
' and EX32 before PGR1. Several methods first check for a captured override and otherwise compute.
' Any exception is caught and shown in a message box with the method name, so Totals already
' assigned before the failure keep their new values.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets PINFP to 5% of the integrated salary over the period days minus DAUS days; reads DAUS,
    ''' so DAUS has to be computed first.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                ' With Option Strict Off the Double Total is implicitly rounded to Integer, using
                ' banker's rounding, so 2.5 absent days becomes 2 and 3.5 becomes 4.
                Dim dausd As Integer = mCONCEPTOS("DAUS").Total
                ' Example: integrated salary 500, period 15 days, DAUS 2 gives 500 * 13 * 0.05 =
                ' 325.
                mCONCEPTOS("PINFP").Total = .SueldoIntegrado * (mPERIODO.Dias - dausd) * 0.05
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Provisions the year-end bonus for the days counted in DVIG, DVAC and DPEND, pro-rating the
    ''' bonus days found in the integration-type table for the worker type and seniority year.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Seniority counts full years worked up to the period end, plus one, so a worker
                ' in the first year of service looks up seniority row 1.
                Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDAGUI As Integer
                Dim mPROAG As Double
                ' The filter matches both the trimmed worker type and the seniority year; only the
                ' first matching row is used.
                Dim DataRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                ' When no row matches, mPROAG stays 0 and PROAG is still written as 0, overwriting
                ' any earlier value.
                If DataRows.Length > 0 Then
                    mDAGUI = DataRows(0).Item("dias_aguinaldo")
                    ' Integer / Integer with the / operator yields a Double, so the fraction is
                    ' not truncated. Example: 15 bonus days, 15 counted days, daily salary 300
                    ' gives 15/365 * 15 * 300 ≈ 184.93.
                    mPROAG = (mDAGUI / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                ' Written outside the If so the Total is reset even when the lookup fails.
                .Item("PROAG").Total = mPROAG
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same seniority lookup and formula as the PROAG provision but stores the result in
    ''' AGUI instead, including the 0 written when no table row matches.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDAGUI As Integer
                Dim mPROAG As Double
                Dim DataRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If DataRows.Length > 0 Then
                    mDAGUI = DataRows(0).Item("dias_aguinaldo")
                    mPROAG = (mDAGUI / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = mPROAG
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation provision: a captured PVAC takes priority, otherwise vacation days from the
    ''' integration-type table are pro-rated like the bonus provision.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured override cascade: the first nonzero of Cap1, Cap2, Cap3 becomes the
                ' Total; if all three are zero the Total is 0, whichever inner branch runs.
                If mCONCEPTOS("PVAC").Capturado = True Then
                    If mCONCEPTOS("PVAC").Cap1 <> 0 Then
                        mCONCEPTOS("PVAC").Total = mCONCEPTOS("PVAC").Cap1
                    Else
                        If mCONCEPTOS("PVAC").Cap2 <> 0 Then
                            mCONCEPTOS("PVAC").Total = mCONCEPTOS("PVAC").Cap2
                        Else
                            If mCONCEPTOS("PVAC").Cap3 <> 0 Then
                                mCONCEPTOS("PVAC").Total = mCONCEPTOS("PVAC").Cap3
                            Else
                                If mCONCEPTOS("PVAC").Cap1 = 0 Then
                                    mCONCEPTOS("PVAC").Total = 0
                                Else
                                    mCONCEPTOS("PVAC").Total = 0
                                End If
                            End If
                        End If
                    End If
                Else

                    ' Same seniority rule as the bonus provision: full years up to the period end
                    ' plus one.
                    Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim mDVACA As Integer
                    Dim mPROV As Double
                    Dim DataRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                    ' Example: 12 vacation days, 15 counted days, daily salary 300 gives 12/365 *
                    ' 15 * 300 ≈ 147.95; with no matching row PVAC becomes 0.
                    If DataRows.Length > 0 Then
                        mDVACA = DataRows(0).Item("dias_vacaciones")
                        mPROV = (mDVACA / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("PVAC").Total = mPROV
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium provision: the vacation provision amount scaled by the premium percentage
    ''' from the same table row, with no captured override.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDVAC As Integer
                Dim mPORCENT As Double
                Dim mPROPV As Double
                Dim DataRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If DataRows.Length > 0 Then
                    mDVAC = DataRows(0).Item("dias_vacaciones")
                    mPORCENT = DataRows(0).Item("porcentaje_prima")
                    ' The percentage is stored as a whole number and divided by 100. Example: the
                    ' 147.95 vacation provision above with porcentaje_prima 25 gives about 36.99.
                    mPROPV = ((mDVAC / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (mPORCENT / 100)
                End If
                .Item("PROPV").Total = mPROPV
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same shape as the INFONAVIT provision but at 2%; DAUS is rounded to Integer the same way.
    ''' Example: 500 * (15 - 2) * 0.02 = 130.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim dausd As Integer = mCONCEPTOS("DAUS").Total
                mCONCEPTOS("SAR").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dausd) * 0.02
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds total perceptions (PERC) and the adjustment subtotal (NOGR) from every concept in
    ''' the collection.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both accumulators are zeroed first so running the method again does not add onto the
            ' previous result.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
                ' NOGR does not check Totaliza, so a perception of class AJUSTE counts here even
                ' when it is excluded from PERC, and can count in both.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU as the sum of all type "D" concepts flagged Totaliza, zeroing it first so
    ''' reruns do not accumulate.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Routes net pay (PERC minus DEDU) into CHEQ for card and cheque payments, unless CHEQ was
    ''' captured; PERC and DEDU must already be computed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim strSql As String
        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim DT As New DataTable
        Dim da As SqlDataAdapter
        Try
            With mCONCEPTOS
                ' Override cascade: the first nonzero of Cap1, Cap2, Cap3; when all are zero the
                ' last branch assigns Cap1, which is 0.
                If .Item("CHEQ").Capturado = True Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    Else
                        If .Item("CHEQ").Cap2 <> 0 Then
                            .Item("CHEQ").Total = .Item("CHEQ").Cap2
                        Else
                            If .Item("CHEQ").Cap3 <> 0 Then
                                .Item("CHEQ").Total = .Item("CHEQ").Cap3
                            Else
                                ' If Cap1 were nonzero the first branch would already have run, so
                                ' this condition always holds here.
                                If .Item("CHEQ").Cap1 = 0 Then
                                    .Item("CHEQ").Total = .Item("CHEQ").Cap1
                                End If
                            End If
                        End If
                    End If
                Else

                    With mTRABAJADOR
                        ' The payment type is trimmed and upper-cased, so " tarjeta" and "Cheque"
                        ' both qualify; any other type leaves CHEQ unchanged.
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            ' In a PTU period the worker's record in dbENC77 decides whether net
                            ' pay goes to TOTA instead of CHEQ.
                            If mPERIODO.IsPtu = True Then
                                strSql = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @clave) and (T.cve343 = 'NO')"

                                cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                                cn.Open()
                                cmd = New SqlCommand
                                cmd.Connection = cn
                                cmd.CommandTimeout = 180
                                cmd.CommandType = CommandType.Text
                                cmd.CommandText = strSql
                                ' The worker key is passed as a parameter and trimmed to match the
                                ' stored value.
                                cmd.Parameters.AddWithValue("@clave", mTRABAJADOR.Clave.Trim)
                                da = New SqlDataAdapter(cmd)
                                da.Fill(DT)
                                ' Exactly one row with cve343 = 'NO' sends the net to TOTA; zero
                                ' rows, or more than one, send it to CHEQ.
                                If DT.Rows.Count = 1 Then
                                    mCONCEPTOS.Item("TOTA").Total = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                                Else
                                    mCONCEPTOS.Item("CHEQ").Total = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                                End If
                                cn.Close()
                                cmd.Dispose()
                                DT.Dispose()
                                da.Dispose()
                                cn.Dispose()
                            Else
                                ' Outside a PTU period the net always goes to CHEQ for these
                                ' payment types.
                                mCONCEPTOS.Item("CHEQ").Total = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                            End If
                        End If
                    End With
                End If

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes CHEQ1 for card and cheque payments as PERC minus concepts 51, 59, 65 and REDO;
    ''' other payment types leave CHEQ1 unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Example: PERC 5000, concept 51 = 400, 59 = 100, 65 = 0, REDO = 0.37 gives
                    ' 4499.63.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets TOTA, the cash net pay, from a captured override or, for EFECTIVO workers, as PERC
    ''' minus DEDU.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("TOTA").Capturado = True Then
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    Else
                        If .Item("TOTA").Cap2 <> 0 Then
                            .Item("TOTA").Total = .Item("TOTA").Cap2
                        Else
                            If .Item("TOTA").Cap3 <> 0 Then
                                .Item("TOTA").Total = .Item("TOTA").Cap3
                            Else
                                ' Reached only when all three captures are zero, so TOTA becomes
                                ' 0; the Else below cannot run.
                                If .Item("TOTA").Cap1 = 0 Then
                                    .Item("TOTA").Total = .Item("TOTA").Cap1
                                Else
                                    .Item("TOTA").Total = 0
                                End If
                            End If
                        End If
                    End If
                Else

                    With mTRABAJADOR
                        ' Non-cash workers keep whatever TOTA already holds, so a PTU-period value
                        ' written by the CHEQ method survives this call.
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            With mCONCEPTOS
                                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                            End With
                        End If
                    End With

                End If

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Alternative routing of net pay that clears CHEQ, TOTA and TARJ and then puts PERC minus DEDU
    ''' into exactly one of them according to payment type.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTOTAL As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three are zeroed first, so a payment type other than TARJETA, CHEQUE or
                ' EFECTIVO leaves every target at 0. Example: PERC 8000, DEDU 1500 and TipoPago
                ' "cheque" gives CHEQ 6500, TOTA 0, TARJ 0.
                .Item("CHEQ").Total() = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' Unlike the CHEQ method, card payments go to TARJ rather than CHEQ, and there are
                ' no captured overrides.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTOTAL
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        .Item("CHEQ").Total = mTOTAL
                    Else
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            .Item("TOTA").Total = mTOTAL
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets EXEN, the exempt total, from a captured override or by summing the exempt part of
    ''' perceptions.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("EXEN").Capturado = True Then
                    If .Item("EXEN").Cap1 <> 0 Then
                        .Item("EXEN").Total = .Item("EXEN").Cap1
                    Else
                        If .Item("EXEN").Cap2 <> 0 Then
                            .Item("EXEN").Total = .Item("EXEN").Cap2
                        Else
                            If .Item("EXEN").Cap3 <> 0 Then
                                .Item("EXEN").Total = .Item("EXEN").Cap3
                            Else
                                If .Item("EXEN").Cap1 = 0 Then
                                    .Item("EXEN").Total = .Item("EXEN").Cap1
                                Else
                                    .Item("EXEN").Total = 0
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Only type "P" concepts with a nonzero Total contribute; Totaliza is not
                    ' checked here, unlike PERC.
                    Dim EXEN As Double = 0
                    For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                        ' A perception with Total 0 is skipped even if its Exento field holds a
                        ' leftover value.
                        If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Then
                            EXEN += mCONCEPTO.Exento
                        End If
                    Next
                    mCONCEPTOS("EXEN").Total = EXEN
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and a non-deductible remainder (EXNDE) using the
    ''' subsidy factor parameter as a percentage.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' With a factor of 0 neither EXDED nor EXNDE is written, so both keep their
                ' previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then

                    Dim mFactor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim EXDED As Double
                    Dim EXNDE As Double
                    ' Example: EXEN 1000 with a factor of 47 gives EXDED 470 and EXNDE 530; the
                    ' two always add back to EXEN.
                    EXDED = .Item("EXEN").Total * mFactor
                    EXNDE = .Item("EXEN").Total - EXDED
                    .Item("EXDED").Total = EXDED
                    .Item("EXNDE").Total = EXNDE

                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills PGR1, PGR2 and PGR3, the taxed perceptions grouped by each concept's Reglamento value.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The captured override only replaces PGR1; in that case PGR2 and PGR3 are left
                ' untouched.
                If mCONCEPTOS("PGR1").Capturado = True Then
                    If mCONCEPTOS("PGR1").Cap1 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                    Else
                        If mCONCEPTOS("PGR1").Cap2 <> 0 Then
                            mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap2
                        Else
                            If mCONCEPTOS("PGR1").Cap3 <> 0 Then
                                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap3
                            Else
                                If mCONCEPTOS("PGR1").Cap1 = 0 Then
                                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                                Else
                                    mCONCEPTOS("PGR1").Total = 0
                                End If
                            End If
                        End If
                    End If
                Else

                    Dim PGR1 As Double = 0
                    Dim PGR2 As Double = 0
                    Dim PGR3 As Double = 0
                    For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                        ' Concepts whose Reglamento is not 80, 86 or 79 add to none of the three
                        ' sums.
                        Select Case mCONCEPTO.Reglamento
                            Case 80
                                PGR1 += mCONCEPTO.Gravado
                            Case 86
                                PGR2 += mCONCEPTO.Gravado
                            Case 79
                                PGR3 += mCONCEPTO.Gravado
                        End Select
                    Next

                    mCONCEPTOS("PGR1").Total = PGR1
                    mCONCEPTOS("PGR2").Total = PGR2
                    ' EX32 must be computed before this method.
                    mCONCEPTOS("PGR3").Total = PGR3 - mCONCEPTOS("EX32").Total
                    ' Clamped at zero. Example: Reglamento 79 taxed amounts of 1200 with EX32 of
                    ' 1500 give -300, stored as 0.
                    If mCONCEPTOS("PGR3").Total < 0 Then mCONCEPTOS("PGR3").Total = 0
                End If

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accumulates 2%SN as a rate applied to each listed perception, resetting it first so reruns
    ''' do not accumulate.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("2%SN").Total = 0
            Dim mCLAVE As String
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The trailing comma here, with the leading comma added below, makes the search
                ' text ",key,".
                mCLAVE = mCONCEPTO.Clave.Trim & ","
                ' InStr returns a position, and a nonzero position acts as true. The list is wrapped
                ' in commas and the key searched as ",key,", so only a whole key matches.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mCLAVE) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza = True Then
                    ' The rate is multiplied directly, without dividing by 100, so a parameter of
                    ' 0.02 adds 2% of each qualifying Total.
                    mCONCEPTOS("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

End Class
