' Payroll formula routines compute provisions, perception and deduction totals and net-pay splits
' for one worker and period. They read and write the Total of named entries in the
' CLS_COLLECTION_CONCEPTOS passed in, and talk to each other only through that collection. That
' makes order matter: day counts such as DAUS, DVIG, DVAC and DPEND must be filled before the
' provisions, PERC and DEDU before any net-pay routine, and EXEN before its deductible split.
' Seniority-based provisions look up one row of dbTIPOSINTEGRACION by worker type and seniority,
' and produce zero when no row matches. Each routine catches any exception, shows it in a message
' box with the routine's name and returns without rethrowing.
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Imports System.Data.SqlClient

Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO


#Region "CONCEPTOS Y PROVISIONES"
    ''' <summary>
    ''' Provisions 5% of the integrated wage over the days worked in the period. Example:
    ''' SueldoIntegrado 300, 15 period days and 2 absence days give 300 × 13 × 0.05 = 195.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Converting DAUS to Integer rounds to the nearest whole day, with ties going to
                ' even, so 1.5 absence days counts as 2 and 2.5 also counts as 2.
                Dim mTEMP_DAUS As Integer = CType(.Item("DAUS").Total, Integer)
                .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mTEMP_DAUS)) * 0.05
            End With
        Catch ex As Exception
            ' Nothing is rethrown, so a total not yet assigned keeps its previous value. For
            ' example, PINFP is unchanged when DAUS is missing from the collection.
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Provisions the year-end bonus for this period. The yearly bonus days from the seniority row
    ''' are prorated over 365, multiplied by the sum of DVIG, DVAC and DPEND, then priced at the
    ''' daily wage. Example: 15 bonus days, a sum of 15 and SueldoDiario 200 give 15/365 × 15 × 200
    ''' ≈ 123.29.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Seniority counts completed years of service. The +1 makes the first year 1,
                ' matching the antiguedad rows.
                Dim mTEMP_ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The filter compares antiguedad as quoted text, so the column must match the
                ' integer's string form. With no matching row the provision stays 0, and with
                ' several rows only the first is used.
                Dim DRtmp() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mTEMP_ANTIGUEDAD & "'")
                Dim mDias_Personal As Integer = 0
                Dim mDias_Empresa As Double = 0
                If DRtmp.Length > 0 Then
                    ' Assigning to an Integer converts the column value, so a fractional day count
                    ' is rounded.
                    mDias_Personal = DRtmp(0)("dias_aguinaldo")
                    mDias_Empresa = (mDias_Personal / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    mDias_Empresa = mDias_Empresa * mTRABAJADOR.SueldoDiario
                End If
                ' This is written even when no row matched, so a missing seniority band replaces
                ' any earlier value with 0.
                .Item("PROAG").Total = mDias_Empresa
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same computation as c_PROAG_PROVISION_AGUINALDO_, written into AGUI instead of PROAG. When
    ''' both routines run in a pass, both totals hold the same amount.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTEMP_ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim DRtmp() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mTEMP_ANTIGUEDAD & "'")
                Dim mDias_Personal As Integer = 0
                Dim mDias_Empresa As Double = 0
                If DRtmp.Length > 0 Then
                    mDias_Personal = DRtmp(0)("dias_aguinaldo")
                    mDias_Empresa = (mDias_Personal / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    mDias_Empresa = mDias_Empresa * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = mDias_Empresa
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same formula with the row's yearly vacation days in place of bonus days. Example:
    ''' 12 vacation days, a DVIG+DVAC+DPEND sum of 15 and SueldoDiario 200 give 12/365 × 15 × 200 ≈
    ''' 98.63.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTEMP_ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim DRtmp() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mTEMP_ANTIGUEDAD & "'")
                Dim mDias_Personal As Integer = 0
                Dim mDias_Empresa As Double = 0
                If DRtmp.Length > 0 Then
                    mDias_Personal = DRtmp(0)("dias_vacaciones")
                    mDias_Empresa = (mDias_Personal / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    mDias_Empresa = mDias_Empresa * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = mDias_Empresa
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The vacation provision is scaled by the row's porcentaje_prima, read as a percentage.
    ''' Continuing the 98.63 example, porcentaje_prima 25 gives about 24.66.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTEMP_ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim DRtmp() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mTEMP_ANTIGUEDAD & "'")
                Dim mVacaciones_Personal As Integer = 0
                Dim mPorcentaje_Prima As Double
                Dim mPROPV As Double = 0
                If DRtmp.Length > 0 Then
                    mVacaciones_Personal = DRtmp(0)("dias_vacaciones")
                    mPorcentaje_Prima = DRtmp(0)("porcentaje_prima")
                    mPROPV = (mVacaciones_Personal / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    mPROPV = mPROPV * mTRABAJADOR.SueldoDiario
                    mPROPV = mPROPV * (mPorcentaje_Prima / 100)
                End If
                .Item("PROPV").Total = mPROPV
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same base as the INFONAVIT provision, at 2% instead of 5%. The earlier example gives 300 ×
    ''' 13 × 0.02 = 78.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTEMP_DAUS As Integer = CType(.Item("DAUS").Total, Integer)
                Dim mSAR As Double = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mTEMP_DAUS)) * 0.02
                .Item("SAR").Total = mSAR
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Both totals are reset before the loop, so a repeated call recalculates instead of
    ''' accumulating. PERC sums perception (P) concepts flagged Totaliza. NOGR sums P concepts of
    ''' class AJUSTE whether flagged or not, so an adjustment can count in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("PERC").Total = 0.0#
            mCONCEPTOS.Item("NOGR").Total = 0.0#
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                End If
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like the PERC total, for deduction (D) concepts flagged Totaliza, and is reset first
    ''' for the same reason.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DEDU").Total = 0.0#
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the net amount for card or cheque payment. A captured CHEQ overrides the calculation,
    ''' taking the first non-zero of Cap1, Cap2 and Cap3. Otherwise the net is PERC − DEDU, and for
    ''' any other payment type CHEQ is left untouched.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTEMPO As New DataTable
            With mCONCEPTOS
                If .Item("CHEQ").Capturado Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ' This branch is reached only when Cap1, Cap2 and Cap3 are all zero, so Total
                    ' becomes 0 instead of keeping an earlier value.
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        'Procedimento para pagos por transferencia electronica
                        If mPERIODO.IsPtu Then
                            ' In a PTU period, a worker with exactly one dbENC77 row whose cve343
                            ' is 'NO' gets the net in TOTA, and CHEQ keeps its prior value. Zero
                            ' rows or several rows put the net in CHEQ, as in a normal period.
                            Dim mSql As String = "SELECT RTRIM(T.cve343) " & _
                                                 "FROM dbENC77 T " & _
                                                 "WHERE(T.cve107 = @CLAVE) " & _
                                                 "and (T.cve343 = 'NO')"
                            ' The Using block disposes the connection even if the query throws.
                            ' The exception then reaches the handler below, and neither total is
                            ' written.
                            Using mConnection As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                            Dim mCommand As SqlCommand
                            Dim mAdapter As SqlDataAdapter
                            mConnection.Open()
                            mCommand = New SqlCommand
                            mCommand.Connection = mConnection
                            mCommand.CommandTimeout = 180
                            mCommand.CommandType = CommandType.Text
                            mCommand.CommandText = mSql
                            ' The worker key is passed as a parameter. Only the number of returned
                            ' rows is used; the column value itself is never read.
                            mCommand.Parameters.AddWithValue("@CLAVE", mTRABAJADOR.Clave.Trim)
                            mAdapter = New SqlDataAdapter(mCommand)
                            mAdapter.Fill(mTEMPO)
                            If mTEMPO.Rows.Count = 1 Then
                                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                            Else
                                .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                            End If
                            mConnection.Close()
                            mCommand.Dispose()
                            mTEMPO.Dispose()
                            mAdapter.Dispose()
                            mConnection.Dispose()
                            End Using
                        Else
                            .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                        End If


                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for card or cheque payment, CHEQ1 is PERC minus the totals of concepts 51, 59, 65 and
    ''' REDO, and DEDU is not subtracted. Example: PERC 5000 less 300, 100, 50 and 0.25 gives
    ''' 4549.75.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    'REDONDEOS
                    Dim mCHEQ1 As Double = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                    .Item("CHEQ1").Total = mCHEQ1
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash counterpart of c_CHEQ_NOMINA_ELECTRONICA_. It uses the same capture priority on TOTA;
    ''' otherwise it writes PERC − DEDU only when TipoPago, trimmed and upper-cased, is EFECTIVO.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("TOTA").Capturado Then
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        With mCONCEPTOS
                            .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                        End With
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Rutinas Nuevas"

    ''' <summary>
    ''' All three payment totals are cleared first, so exactly one of TARJ, CHEQ or TOTA carries the
    ''' net pay, chosen by payment type. An unrecognised type leaves all three at 0. Captured values
    ''' and the PTU lookup play no part here.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTEMPOPSD As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTEMPOPSD
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTEMPOPSD
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTEMPOPSD

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the Exento part of every P concept with a non-zero Total and overwrites EXEN, so
    ''' repeated calls do not accumulate.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEXEN As Double = 0.0#
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' A concept whose Total is 0 adds nothing, even if its Exento is non-zero.
                If mCONCEPTO.TipoConcepto.Trim = "P" And Not mCONCEPTO.Total = 0.0# Then
                    mEXEN += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = mEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, read as a percentage. Example: factor 53 and EXEN 1000 give
    ''' EXDED 530 and EXNDE 470. With a zero factor, both totals keep whatever values they already
    ''' had.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mFACT_SUBSIDIO As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mEXDED As Double = .Item("EXEN").Total * mFACT_SUBSIDIO
                    Dim mEXNDE As Double = .Item("EXEN").Total - mEXDED
                    .Item("EXDED").Total = mEXDED
                    .Item("EXNDE").Total = mEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Buckets each concept's Gravado amount by its Reglamento code into three totals. Concepts
    ''' with other codes are skipped, and all three totals are written even when 0.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPGR1 As Double = 0.0#
            Dim mPGR2 As Double = 0.0#
            Dim mPGR3 As Double = 0.0#
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80 '"PGR1"
                        mPGR1 += mCONCEPTO.Gravado
                    Case 86 '"PGR2"
                        mPGR2 += mCONCEPTO.Gravado
                    Case 79 '"PGR3"
                        mPGR3 += mCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = mPGR1
            mCONCEPTOS.Item("PGR2").Total = mPGR2
            mCONCEPTOS.Item("PGR3").Total = mPGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies a rate to each listed P concept that is non-zero and flagged Totaliza. The rate
    ''' parameter is multiplied as stored, not divided by 100, so with 0.02 a concept total of 1000
    ''' adds 20.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("2%SN").Total = 0.0#
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Example of the whole-key match below: the list '01, 02,10' becomes ',01,02,10,'
                ' to search in. Key 10 searches for ',10,' and matches, while key 1 searches for
                ' ',1,' and does not.
                Dim mTEMPORAL As String = mCONCEPTO.Clave.Trim & ","
                ' InStr gives a position, and any non-zero position counts as a match. Both sides
                ' are bounded by commas so only whole keys match, and the last key in
                ' Conceptos2pSn needs no trailing comma.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mTEMPORAL) And mCONCEPTO.TipoConcepto.Trim = "P" And Not mCONCEPTO.Total = 0.0# And mCONCEPTO.Totaliza Then
                    ' Each matching concept adds its own product, so the total equals the rate
                    ' times the sum of the matching concept totals.
                    mCONCEPTOS.Item("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into DINCAP, DVAC and DAUS and
    ''' zeroes net pay: CHEQ for card or cheque, TOTA for every other payment type. PERC, DEDU and
    ''' the provisions are not reset here.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0D
            Else
                mCONCEPTOS.Item("TOTA").Total = 0D
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                Else
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
