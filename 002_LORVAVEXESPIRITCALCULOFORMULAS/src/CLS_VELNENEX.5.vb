' Computes payroll concept totals for one worker and one period. Each method reads and writes
' entries of the shared concept collection, which is keyed by concept code. The provision methods
' look up day allowances for the worker type and seniority in dbTIPOSINTEGRACION. The summary
' methods loop over every concept to build PERC, DEDU, EXEN, PGR1 to PGR3 and 2%SN, and the
' payment methods place PERC minus DEDU into CHEQ, TARJ, TOTA or CHEQ1 according to the worker's
' payment type. Because totals feed one another, call order matters: day counts before provisions,
' PERC and DEDU before any net amount, and EXEN before EXDED. Each method catches its own
' exceptions, shows a message box and returns normally, so any totals written before the failure
' stay in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Windows.Forms
Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Accrues the year-end bonus for the period: the yearly bonus days are prorated over 365 and
    ''' applied to the paid days (DVIG, DVAC and DPEND) at the daily wage. The result goes to PROAG.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_NOM As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_NOM = mCONCEPTOS
            Dim antiguedad As Integer
            ' Seniority counts completed years, so a December hire with a period ending the next
            ' January has 0. The + 1 makes the first year look up the row with antiguedad 1.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim RowSelect() As DataRow
            ' Filters on the trimmed worker type and the shifted seniority. Only the first
            ' matching row is used, and any further matches are ignored.
            RowSelect = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim valor As Double
            If RowSelect.Length > 0 Then
                Dim dias_aguinaldo As Integer = RowSelect(0).Item("dias_aguinaldo")
                ' VB's / divides as floating point, so the integer days are not truncated. For
                ' example, with 15 bonus days, 15 paid days and a daily wage of 200: 15 / 365 × 15
                ' × 200 ≈ 123.29.
                valor = (dias_aguinaldo / 365) * (mCOL_NOM("DVIG").Total + mCOL_NOM("DVAC").Total + mCOL_NOM("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' When no row matches, valor keeps its default of 0, so PROAG is overwritten with zero
            ' rather than left unchanged.
            mCOL_NOM("PROAG").Total = valor
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_ but stores the result in
    ''' AGUI instead of PROAG.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_NOM As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_NOM = mCONCEPTOS
            Dim antiguedad As Integer
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim RowSelect() As DataRow
            RowSelect = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim valor As Double
            If RowSelect.Length > 0 Then
                Dim dias_aguinaldo As Integer = RowSelect(0).Item("dias_aguinaldo")
                valor = (dias_aguinaldo / 365) * (mCOL_NOM("DVIG").Total + mCOL_NOM("DVAC").Total + mCOL_NOM("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCOL_NOM("AGUI").Total = valor
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the vacation days of the seniority row in place of the bonus days. For example, 12
    ''' days, 15 paid days and a wage of 200 give 12 × 15 × 200 / 365 ≈ 98.63 in PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_NOM As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_NOM = mCONCEPTOS
            Dim antiguedad As Integer
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim RowSelect() As DataRow
            RowSelect = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim valor As Double
            If RowSelect.Length > 0 Then
                Dim dias_vacaciones As Integer = RowSelect(0).Item("dias_vacaciones")
                valor = (dias_vacaciones / 365) * (mCOL_NOM("DVIG").Total + mCOL_NOM("DVAC").Total + mCOL_NOM("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCOL_NOM("PVAC").Total = valor
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the row's porcentaje_prima, read as a percentage, on top of the vacation provision.
    ''' With the figures above and a premium of 25, the result is 98.63 × 0.25 ≈ 24.66 in PROPV.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_NOM As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_NOM = mCONCEPTOS
            Dim antiguedad As Integer
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim RowSelect() As DataRow
            RowSelect = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim valor As Double
            If RowSelect.Length > 0 Then
                Dim dias_vacaciones As Integer = RowSelect(0).Item("dias_vacaciones")
                Dim porcentaje_prima As Double = RowSelect(0).Item("porcentaje_prima")
                valor = (dias_vacaciones / 365) * (mCOL_NOM("DVIG").Total + mCOL_NOM("DVAC").Total + mCOL_NOM("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
            End If
            mCOL_NOM("PROPV").Total = valor
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Charges 0.02 of the integrated wage for each period day not lost to absence. DAUS must
    ''' already hold the absence days, for example from c_NO_CALCULADO_INCAPACITADO.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_NOM As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_NOM = mCONCEPTOS
            ' Storing the total in an Integer rounds any fractional absence to a whole day before
            ' the subtraction.
            Dim dias_ausentismo As Integer = mCOL_NOM("DAUS").Total
            ' For example, with an integrated wage of 300, a 15-day period and 2 absent days: 300
            ' × 13 × 0.02 = 78.
            Dim valor_sar As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_ausentismo) * 0.02
            mCOL_NOM("SAR").Total = valor_sar
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sums into PERC every perception (type "P") flagged Totaliza. In the same pass, it sums into
    ''' NOGR every perception whose class is AJUSTE.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both totals are cleared first, so calling the method again after concepts change
            ' recalculates them instead of adding to old sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            Dim mCON_NOM As CLS_CONCEPTO
            For Each mCON_NOM In mCONCEPTOS
                If mCON_NOM.TipoConcepto.Trim = "P" And mCON_NOM.Totaliza Then
                    mCONCEPTOS("PERC").Total = mCONCEPTOS("PERC").Total + mCON_NOM.Total
                End If
                ' This test ignores Totaliza, so an AJUSTE perception that also totalizes is
                ' counted in both PERC and NOGR.
                If mCON_NOM.TipoConcepto.Trim = "P" And mCON_NOM.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total = mCONCEPTOS("NOGR").Total + mCON_NOM.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Clears DEDU and then adds every deduction (type "D") flagged Totaliza. Like PERC, it must
    ''' run after all deduction concepts are final.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            Dim mCON_NOM As CLS_CONCEPTO
            For Each mCON_NOM In mCONCEPTOS
                If mCON_NOM.TipoConcepto.Trim = "D" And mCON_NOM.Totaliza Then
                    mCONCEPTOS("DEDU").Total = mCONCEPTOS("DEDU").Total + mCON_NOM.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets CHEQ, or in one PTU case TOTA, for card or cheque payment. PERC and DEDU must already
    ''' be computed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_NOM As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_NOM = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            mTRAB = mTRABAJADOR
            ' A captured value takes precedence over the computed net. Cap1 is used first, then
            ' Cap2, then Cap3, taking the first one that is non-zero.
            If mCOL_NOM("CHEQ").Capturado Then
                If mCOL_NOM("CHEQ").Cap1 <> 0 Then
                    mCOL_NOM("CHEQ").Total = mCOL_NOM("CHEQ").Cap1
                ElseIf mCOL_NOM("CHEQ").Cap2 <> 0 Then
                    mCOL_NOM("CHEQ").Total = mCOL_NOM("CHEQ").Cap2
                ElseIf mCOL_NOM("CHEQ").Cap3 <> 0 Then
                    mCOL_NOM("CHEQ").Total = mCOL_NOM("CHEQ").Cap3
                ElseIf mCOL_NOM("CHEQ").Cap1 = 0 Then
                    mCOL_NOM("CHEQ").Total = mCOL_NOM("CHEQ").Cap1
                End If
            Else
                ' The payment type is trimmed and upper-cased, so " tarjeta " matches as well.
                ' Other payment types leave CHEQ untouched here.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    If mPERIODO.IsPtu Then
                        ' Looks for a dbENC77 row for this worker key whose cve343 is 'NO'. The
                        ' key is passed as the @clave parameter rather than joined into the SQL
                        ' text.
                        Dim _comandoSQL As String = "SELECT RTRIM(T.cve343) " & _
                                                        "FROM dbENC77 T " & _
                                                        "WHERE(T.cve107 = @clave) " & _
                                                        "and (T.cve343 = 'NO')"
                        Dim _conn As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                        Dim _sqlCommand As SqlCommand
                        _sqlCommand = New SqlCommand()
                        _sqlCommand.Connection = _conn
                        _sqlCommand.CommandTimeout = 180
                        _sqlCommand.CommandType = CommandType.Text
                        _sqlCommand.CommandText = _comandoSQL
                        _sqlCommand.Parameters.AddWithValue("@clave", mTRABAJADOR.Clave.Trim)
                        Dim _dataAdapter As New SqlDataAdapter(_sqlCommand)
                        Dim dt As New DataTable
                        ' The Finally block closes and disposes the connection, command and
                        ' adapter even when Fill throws. The outer Catch then reports the error.
                        Try
                            _conn.Open()
                            _dataAdapter.Fill(dt)
                        Finally
                            _conn.Close()
                            _sqlCommand.Dispose()
                            _dataAdapter.Dispose()
                            _conn.Dispose()
                        End Try
                        ' Exactly one matching row sends the net amount to TOTA and leaves CHEQ as
                        ' it was. Zero rows, or more than one, send it to CHEQ.
                        If dt.Rows.Count = 1 Then 'SI TRABAJADOR NO APLICA PARTICIPACION
                            'SI TIPO PAGO EOF TARJETA
                            'TOTAL PERCEPCIONES - TOTAL DEDUCCIONES
                            mCOL_NOM("TOTA").Total = mCOL_NOM("PERC").Total - mCOL_NOM("DEDU").Total
                        Else
                            'SI TRABAJADOR SI APLICA A PPARTICIPACION
                            'TOTAL PERCEPCIONES - TOTAL DEDUCCIONES
                            mCOL_NOM("CHEQ").Total = mCOL_NOM("PERC").Total - mCOL_NOM("DEDU").Total
                        End If
                        dt.Dispose()
                    Else
                        ' Outside PTU periods, no lookup is made and card or cheque payment always
                        ' puts the net amount in CHEQ.
                        mCOL_NOM("CHEQ").Total = mCOL_NOM("PERC").Total - mCOL_NOM("DEDU").Total
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque payment only, subtracts concepts 51, 59, 65 and REDO from PERC rather
    ''' than subtracting the full DEDU. For example, PERC 5000 minus (300 + 100 + 0 + 0.4) gives
    ''' 4599.6 in CHEQ1.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_NOM As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCOL_NOM = mCONCEPTOS
                mCOL_NOM("CHEQ1").Total = mCOL_NOM("PERC").Total - (mCOL_NOM("51").Total + mCOL_NOM("59").Total + mCOL_NOM("65").Total + mCOL_NOM("REDO").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the CHEQ logic for cash. A captured TOTA uses the first non-zero of Cap1, Cap2 and
    ''' Cap3, or 0 if all are zero. Otherwise only an EFECTIVO worker gets PERC minus DEDU.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_NOM As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_NOM = mCONCEPTOS
            If mCOL_NOM("TOTA").Capturado Then
                If mCOL_NOM("TOTA").Cap1 <> 0 Then
                    mCOL_NOM("TOTA").Total = mCOL_NOM("TOTA").Cap1
                ElseIf mCOL_NOM("TOTA").Cap2 <> 0 Then
                    mCOL_NOM("TOTA").Total = mCOL_NOM("TOTA").Cap2
                ElseIf mCOL_NOM("TOTA").Cap3 <> 0 Then
                    mCOL_NOM("TOTA").Total = mCOL_NOM("TOTA").Cap3
                ElseIf mCOL_NOM("TOTA").Cap1 = 0 Then
                    mCOL_NOM("TOTA").Total = mCOL_NOM("TOTA").Cap1
                End If
            Else
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    mCOL_NOM = mCONCEPTOS
                    mCOL_NOM("TOTA").Total = mCOL_NOM("PERC").Total - mCOL_NOM("DEDU").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Places the net amount into one of three concepts according to payment type, with no capture
    ''' or PTU handling.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_NOM As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_NOM = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim total As Double
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            total = mCOL_NOM("PERC").Total - mCOL_NOM("DEDU").Total
            ' All three are cleared first, so exactly one holds the net amount afterwards. An
            ' unrecognised payment type leaves all three at zero.
            mCOL_NOM("CHEQ").Total = 0
            mCOL_NOM("TOTA").Total = 0
            mCOL_NOM("TARJ").Total = 0

            ' For example, PERC 8000, DEDU 1500 and payment type " tarjeta " give TARJ = 6500,
            ' with CHEQ and TOTA at 0.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCOL_NOM("TARJ").Total = total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCOL_NOM("CHEQ").Total = total

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCOL_NOM("TOTA").Total = total

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds up the exempt part of each perception that has a non-zero total and writes the sum to
    ''' EXEN.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim exen As Double
            exen = 0
            Dim mCON_NOM As CLS_CONCEPTO
            For Each mCON_NOM In mCONCEPTOS
                ' A perception whose total is zero adds nothing, even if its Exento value is
                ' non-zero.
                If mCON_NOM.TipoConcepto.Trim = "P" And mCON_NOM.Total <> 0 Then
                    exen = exen + mCON_NOM.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = exen
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible share (EXDED) and the remainder (EXNDE). EXEN must be computed
    ''' first by c_EXEN_EXENTOS_NOMINA_.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_NOM As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_NOM = mCONCEPTOS
            ' With a factor of 0, neither EXDED nor EXNDE is written, so both keep whatever values
            ' they held before.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim percent As Double
                percent = gPARAMS02.FactorSubcidio / 100
                Dim deducible As Double
                Dim exento_neto As Double

                ' FactorSubcidio is a percentage. For example, EXEN 1000 with a factor of 53 gives
                ' EXDED 530 and EXNDE 470.
                deducible = mCOL_NOM("EXEN").Total * percent
                exento_neto = mCOL_NOM("EXEN").Total - deducible
                mCOL_NOM("EXDED").Total = deducible
                mCOL_NOM("EXNDE").Total = exento_neto
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Groups the taxable amounts of all concepts by their rule. PGR1 rules feed PGR1, NOGR1 rules
    ''' feed PGR2 and PGR1NG rules feed PGR3.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gravado1, gravado2, gravado3 As Double
            Dim mCON_NOM As CLS_CONCEPTO
            gravado1 = 0
            gravado2 = 0
            gravado3 = 0

            For Each mCON_NOM In mCONCEPTOS
                ' Concepts under any other rule are skipped. Each bucket starts from zero, so
                ' repeated calls do not accumulate.
                Select Case mCON_NOM.Reglamento
                    Case Is = ISR_REGLAMENTO.PGR1
                        gravado1 = gravado1 + mCON_NOM.Gravado
                    Case Is = ISR_REGLAMENTO.NOGR1
                        gravado2 = gravado2 + mCON_NOM.Gravado
                    Case Is = ISR_REGLAMENTO.PGR1NG
                        gravado3 = gravado3 + mCON_NOM.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = gravado1
            mCONCEPTOS("PGR2").Total = gravado2
            mCONCEPTOS("PGR3").Total = gravado3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accumulates the payroll tax into 2%SN from the perceptions listed in
    ''' gPARAMS02.Conceptos2pSn.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Cleared first so that a recalculation replaces the old amount instead of adding to
            ' it.
            mCONCEPTOS("2%SN").Total = 0

            Dim mCON_NOM As CLS_CONCEPTO
            Dim texto As String

            For Each mCON_NOM In mCONCEPTOS
                ' The key wrapped in commas is searched for in the list, also wrapped in commas
                ' with its spaces removed, so only a whole key matches: "1" is not found inside
                ' "21", and the last entry needs no comma of its own.
                texto = "," & mCON_NOM.Clave.Trim & ","
                ' InStr returns 0 when the key is absent, which the If treats as False. A listed
                ' concept also needs type "P", a non-zero total and Totaliza to count.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", texto) And mCON_NOM.TipoConcepto.Trim = "P" And mCON_NOM.Total <> 0 And mCON_NOM.Totaliza Then
                    ' Each qualifying total is multiplied by the configured rate as given, with no
                    ' division by 100. A total T therefore adds T times _2PorcientoSobreNomina.
                    mCONCEPTOS("2%SN").Total = mCONCEPTOS("2%SN").Total + (mCON_NOM.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into DINCAP, DVAC and DAUS, which
    ''' feed the provisions and SAR. It also zeroes the payment concept.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card or cheque workers get CHEQ cleared. Every other payment type, cash included,
            ' gets TOTA cleared instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Walks the concepts and checks each key against gPARAMS02.ConceptosIETU with a plain
    ''' substring search. It writes no totals.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON_NOM As CLS_CONCEPTO
        Try
            For Each mCON_NOM In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCON_NOM.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function
End Class
