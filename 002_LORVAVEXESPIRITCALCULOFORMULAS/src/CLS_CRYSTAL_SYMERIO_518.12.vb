' Payroll formulas for one worker and one period. Each public method reads the worker, the period
' and the shared concept collection, and writes its result into the Total of one or more concepts
' looked up by key, so the methods pass data to each other only through those totals. The order of
' calls therefore matters: DAUS must be filled before PINFP and SAR, PERC and DEDU before the
' payment methods, and EXEN before its deductible split. Four methods look up days and percentages
' in dbTIPOSINTEGRACION by worker type and seniority, and several add one extra day under the same
' five-part condition. Every method catches its own exceptions, shows them in a message box and
' returns normally, so a failing step keeps the writes it made before the error.
Imports MinetraLogic
Imports MinetraCore
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.UTILERIAS
Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO
    ''' <summary>
    ''' Computes PINFP as 5% of the integrated wage times the period's days, plus the possible extra
    ''' day, minus the absence days in DAUS. With SueldoIntegrado 300, Dias 15, the extra day and
    ''' DAUS 2, the result is 300 * (15 + 1 - 2) * 0.05 = 210. The function returns no value; its
    ''' only output is the written total.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Inside the innermost With, leading-dot members such as .Categoria,
                    ' .IsMesFin, .FechaInicial and .Dias belong to mPERIODO, not to the worker or
                    ' the concepts.
                    With mPERIODO
                        Dim mAUS As Integer
                        Dim mPAGO_CONFIANZA As Integer
                        Dim mNDIAS_MES As Integer
                        ' The month length comes from FechaInicial only, so a period that starts
                        ' in a 31-day month qualifies even if it ends in a shorter one.
                        mNDIAS_MES = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        mPAGO_CONFIANZA = 0
                        ' The extra day applies only when all five conditions hold: a 31-day
                        ' month, a period Categoria starting with Q, IsMesFin set, a worker type
                        ' starting with C, and the global PagoConfianza flag. VB's And evaluates
                        ' every operand, with no short-circuit.
                        If mNDIAS_MES = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            mPAGO_CONFIANZA = 1
                        End If
                        ' Assigning the DAUS total to an Integer rounds it, so a fractional
                        ' absence count such as 1.5 becomes 2.
                        mAUS = mCONCEPTOS.Item("DAUS").Total
                        mCONCEPTOS.Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (.Dias + mPAGO_CONFIANZA - mAUS)) * 0.05
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTabla As DataTable
            Dim mRows() As DataRow
            Dim mDIAS As Integer
            Dim mTOTAL As Double
            Dim mANTIGUEDAD As Integer
            With mCONCEPTOS
                ' Completed years plus one. A December hire with a period ending the next January
                ' gets 1. The +1 makes the first year count as 1.
                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The seniority is compared as quoted text, and only the first matching row is
                ' used. A worker type or seniority with no row leaves mTOTAL at 0, and that 0 is
                ' still written to PROAG.
                mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If mRows.Length > 0 Then
                    mDIAS = mRows(0)!dias_aguinaldo
                    ' The table days are prorated over 365 and applied to the DNOM plus DPEND
                    ' totals at the daily wage. With 15 table days, DNOM 14, DPEND 1 and
                    ' SueldoDiario 200, the result is 15 / 365 * 15 * 200 ≈ 123.29. The / operator
                    ' gives a fractional result even though mDIAS is an Integer.
                    mTOTAL = ((mDIAS / 365) * (.Item("DNOM").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = mTOTAL
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the same calculation as PROAG, but adds the extra day from the five-part condition to
    ''' DNOM plus DPEND before prorating, and writes the result to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTabla As DataTable
            Dim mRows() As DataRow
            Dim mDIAS As Integer
            Dim mTOTAL As Double
            Dim mANTIGUEDAD As Integer
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mPAGO_CONFIANZA As Integer
                        Dim mNDIAS_MES As Integer
                        mNDIAS_MES = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        mPAGO_CONFIANZA = 0
                        If mNDIAS_MES = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            mPAGO_CONFIANZA = 1
                        End If
                        mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                        If mRows.Length > 0 Then
                            mDIAS = mRows(0)!dias_aguinaldo
                            ' With 15 table days, DNOM 14, DPEND 1, the extra day and SueldoDiario
                            ' 200, the result is 15 / 365 * 16 * 200 ≈ 131.51. Without a matching
                            ' row, AGUI is set to 0.
                            mTOTAL = ((mDIAS / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mPAGO_CONFIANZA)) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("AGUI").Total = mTOTAL
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors AGUI, but reads dias_vacaciones from the same row and writes PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTabla As DataTable
            Dim mRows() As DataRow
            Dim mDIAS As Integer
            Dim mTOTAL As Double
            Dim mANTIGUEDAD As Integer
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mPAGO_CONFIANZA As Integer
                        Dim mNDIAS_MES As Integer
                        mNDIAS_MES = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        mPAGO_CONFIANZA = 0
                        If mNDIAS_MES = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            mPAGO_CONFIANZA = 1
                        End If
                        mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                        If mRows.Length > 0 Then
                            mDIAS = mRows(0)!dias_vacaciones
                            mTOTAL = ((mDIAS / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mPAGO_CONFIANZA)) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("PVAC").Total = mTOTAL
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the PVAC proration without the extra day and scales it by the row's porcentaje_prima,
    ''' which is stored as a whole percentage.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTabla As DataTable
            Dim mRows() As DataRow
            Dim mPCT_PRIMA As Double
            Dim mDIAS As Integer
            Dim mTOTAL As Double
            Dim mANTIGUEDAD As Integer
            With mCONCEPTOS
                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If mRows.Length > 0 Then
                    mDIAS = mRows(0)!dias_vacaciones
                    mPCT_PRIMA = mRows(0)!porcentaje_prima
                    ' With 12 vacation days, DNOM plus DPEND of 15, SueldoDiario 200 and a
                    ' percentage of 25, the result is 12 / 365 * 15 * 200 ≈ 98.63, times 0.25 ≈
                    ' 24.66.
                    mTOTAL = ((mDIAS / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (mPCT_PRIMA / 100)
                End If
                .Item("PROPV").Total = mTOTAL
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same base as PINFP, including the rounding of DAUS, but at 2% instead of 5%, and
    ''' writes SAR. With the numbers from the PINFP example, the result is 300 * 14 * 0.02 = 84.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mTOTAL_SAR As Double
                        Dim mPAGO_CONFIANZA As Integer
                        Dim mNDIAS_MES As Integer
                        mNDIAS_MES = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        mPAGO_CONFIANZA = 0
                        If mNDIAS_MES = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            mPAGO_CONFIANZA = 1
                        End If
                        Dim mAUS As Integer
                        mAUS = mCONCEPTOS.Item("DAUS").Total
                        mTOTAL_SAR = (mTRABAJADOR.SueldoIntegrado * (.Dias + mPAGO_CONFIANZA - mAUS)) * (2 / 100)
                        mCONCEPTOS.Item("SAR").Total = mTOTAL_SAR
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' AYDE is set to the fixed amount only for this one active worker type,
                    ' company and branch. In every other case it keeps whatever value it already
                    ' had and is not reset to 0.
                    If .Activo = True Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                mCONCEPTOS.Item("AYDE").Total = 210
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                ' Both totals are zeroed first because the loop adds into them; without this, a
                ' second run would double them.
                .Item("PERC").Total = 0
                .Item("NOGR").Total = 0
                For Each vCONCEPTO In mCONCEPTOS
                    If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Totaliza Then
                        .Item("PERC").Total += vCONCEPTO.Total
                    End If
                    ' NOGR checks ClaseCon instead of Totaliza. An AJUSTE perception is therefore
                    ' counted in NOGR whether or not it totalizes, and also in PERC when it does.
                    If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                        .Item("NOGR").Total += vCONCEPTO.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                ' DEDU is zeroed before summing, as PERC is, so reruns do not accumulate. Only
                ' D-type concepts with Totaliza set are added.
                .Item("DEDU").Total = 0
                For Each vCONCEPTO In mCONCEPTOS
                    If vCONCEPTO.TipoConcepto.Trim = "D" And vCONCEPTO.Totaliza Then
                        .Item("DEDU").Total += vCONCEPTO.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPOSICION As Integer
            Dim mTOTAL As Double
            Dim mVALOR As Double
            With mCONCEPTOS
                ' Needs PERC and DEDU to be current, so c_PERC_PERCEPCIONES_ and
                ' c_DEDU_DEDUCCIONES_ must run first. With PERC 5000 and DEDU 1200, the net is
                ' 3800.
                mTOTAL = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' TipoPago is trimmed and upper-cased, so " tarjeta" and "TARJETA" match alike.
                ' The net goes to exactly one of TARJ, CHEQ or TOTA, and any other payment type
                ' leaves all three at 0.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Routes the net to TARJ, CHEQ or TOTA in the same way as c_CHEQ_NOMINA_ELECTRONICA_, after
    ''' first handling the negative-net case.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPOSICION As Integer
            Dim mTOTAL As Double
            Dim mVALOR As Double
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        mTOTAL = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                        ' CreaSobreGiro is called, and SGIRO updated, only when DEDU is nonzero.
                        ' The call receives the worker key, the period's current sequence, the net
                        ' and the period key. When DEDU is 0, SGIRO keeps its previous value.
                        If Not mCONCEPTOS.Item("DEDU").Total = 0 Then
                            mPOSICION = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mTOTAL, mPERIODO.Clave.Trim)
                            ' A negative net is stored in SGIRO as a positive amount: a net of
                            ' -250 gives SGIRO 250, and any net of 0 or more sets it to 0. The
                            ' payment concept below still receives the signed net.
                            If mTOTAL < 0 Then
                                mVALOR = mTOTAL * (-1)
                                mCONCEPTOS.Item("SGIRO").Total = mVALOR
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If
                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = mTOTAL
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = mTOTAL
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = mTOTAL
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only card and cheque payments get CHEQ1; for any other type it is left as it
                ' was. CHEQ1 subtracts the totals of the concepts keyed 51, 59, 65 and REDO from
                ' PERC, not DEDU, so PERC must already be summed.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Writes TOTA only for cash payments and leaves it unchanged otherwise. It needs
                ' PERC and DEDU to be summed first.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            Dim mEXENTO As Double
            mEXENTO = 0
            ' Adds the Exento amount of every P concept with a nonzero Total, without checking
            ' Totaliza. The sum is built in a local, so the old EXEN value is simply replaced. For
            ' example, exempt parts of 400 and 250 on two paid perceptions give EXEN 650.
            For Each vCONCEPTO In mCONCEPTOS
                If vCONCEPTO.TipoConcepto.Trim = "P" And Not vCONCEPTO.Total = 0 Then
                    mEXENTO = mEXENTO + vCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = mEXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A FactorSubcidio of 0 skips the split and leaves EXDED and EXNDE at their
                ' previous values. Otherwise the factor is a percentage of EXEN: with EXEN 1000
                ' and a factor of 30, EXDED is 300 and EXNDE is 700. EXEN must be computed first.
                If gPARAMS02.FactorSubcidio = 0 Then
                Else
                    Dim mFACTOR As Double
                    Dim mDEDUCIBLE As Double
                    Dim mNO_DEDUCIBLE As Double
                    mFACTOR = gPARAMS02.FactorSubcidio / 100
                    mDEDUCIBLE = .Item("EXEN").Total * mFACTOR
                    mNO_DEDUCIBLE = .Item("EXEN").Total - mDEDUCIBLE
                    .Item("EXDED").Total = mDEDUCIBLE
                    .Item("EXNDE").Total = mNO_DEDUCIBLE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All the work is done in GENERA_PERCEPCION_GRAVADA_; any exception that reaches here
            ' is reported under this method's name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                ' All three totals are zeroed before the loop adds into them, so a rerun starts
                ' from 0.
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0
                For Each vCONCEPTO In mCONCEPTOS
                    Dim COBRO_2_POR_CIENTO As Integer
                    Dim mCADENA As String
                    ' The key and Conceptos2pSn are wrapped in commas, so only a whole key
                    ' matches and the last entry needs no comma of its own.
                    mCADENA = vCONCEPTO.Clave.Trim & ","
                    ' Mixing an Integer with Booleans makes And bitwise, with True as -1. The
                    ' result equals the InStr position when the key is listed and the concept is a
                    ' totalizing P with a nonzero Total, and 0 otherwise; the If treats any
                    ' nonzero value as true. Spaces are removed from the list, so "P01, P02" works
                    ' like "P01,P02".
                    COBRO_2_POR_CIENTO = InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mCADENA) And vCONCEPTO.TipoConcepto.Trim = "P" And Not vCONCEPTO.Total = 0 And vCONCEPTO.Totaliza
                    If COBRO_2_POR_CIENTO Then
                        ' _2PorcientoSobreNomina is used directly as a multiplier, not divided by
                        ' 100, while B2%N keeps the base. A listed concept of 1000 with a factor
                        ' of 0.02 adds 20 to 2%SN and 1000 to B2%N.
                        .Item("2%SN").Total += vCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += vCONCEPTO.Total
                    End If
                    ' ConceptosIETU is also matched on whole entries, with no type or Totaliza
                    ' filter, so every listed concept is added.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & vCONCEPTO.Clave.Trim & ",") <> 0 Then
                        .Item("BIETU").Total += vCONCEPTO.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies the worker's incapacity and absence days into DINCAP and DAUS. PINFP and
                ' SAR read DAUS, so they see these days only if this method runs before them.
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Card and cheque payments zero CHEQ, and every other payment type zeroes TOTA;
                ' TARJ is not touched here.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
End Class
