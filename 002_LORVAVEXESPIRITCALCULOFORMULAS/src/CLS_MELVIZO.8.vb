' Payroll formula routines that each take a worker, a period and the concept collection, read
' other concepts' totals or the worker's data, and write the result into a concept's Total instead
' of returning it. The provision formulas look up per-worker-type, per-seniority day counts in the
' shared dbTIPOSINTEGRACION table and scale them by days worked and the daily wage. The totalling
' formulas build PERC and DEDU, and the net-pay formulas then turn their difference into CHEQ,
' TOTA, TARJ or CHEQ1 depending on the worker's pay type, so PERC and DEDU must be filled first.
' Exempt and taxable totals are regrouped from each concept's Exento and Gravado values, with
' parameters read from gPARAMS02. Every routine catches its own exceptions, shows them in a
' message box and goes on, so a failing formula leaves its target concept at whatever value it
' already held.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO

#Region "PROVISIONES"
    '*******************************************
    '*******************************************
    '*******************************************
    '*******         PROVISIONES          ******
    '*******************************************
    '*******************************************
    '*******************************************
    '*******************************************

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mANTIGUEDAD As Integer
        Dim mDIAS As Integer
        Dim mTOTAL As Double
        Dim mROWS As DataRow()
        Try
            ' Seniority counts completed years up to the period end, and the +1 makes the first
            ' year 1. A hire in December with a period ending the next January gives 0 + 1 = 1.
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The row is picked by the trimmed worker type and the seniority, with both compared
            ' as text inside a string-built filter. If no row matches, mTOTAL keeps its default of
            ' 0.
            mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & CStr(mANTIGUEDAD) & "'")
            If mROWS.Length > 0 Then
                mDIAS = CInt(mROWS(0)("dias_aguinaldo"))
                ' VB's / divides in floating point, so mDIAS / 365 is not truncated. Example: 15
                ' days, DVIG 15, DVAC 0, DPEND 0 and a daily wage of 300 give 15 / 365 * 15 * 300
                ' ≈ 184.93.
                mTOTAL = mDIAS / 365 * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' The assignment runs even when no row was found, so a missing table entry sets PROAG
            ' to 0 rather than leaving an old value.
            mCONCEPTOS("PROAG").Total = mTOTAL
        Catch ex As Exception
            ' If the lookup or a concept access throws before the assignment above, PROAG keeps
            ' its previous total.
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but written to AGUI. The two are
    ''' separate copies, so a change to one does not reach the other.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mANTIGUEDAD As Integer
        Dim mDIAS As Integer
        Dim mTOTAL As Double
        Dim mROWS As DataRow()
        Try
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & CStr(mANTIGUEDAD) & "'")
            If mROWS.Length > 0 Then
                mDIAS = CInt(mROWS(0)("dias_aguinaldo"))
                mTOTAL = mDIAS / 365 * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS("AGUI").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as the aguinaldo provision, but it takes dias_vacaciones from the seniority row
    ''' and writes PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mANTIGUEDAD As Integer
        Dim mDIAS As Integer
        Dim mTOTAL As Double
        Dim mROWS As DataRow()
        Try
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & CStr(mANTIGUEDAD) & "'")
            If mROWS.Length > 0 Then
                mDIAS = CInt(mROWS(0)("dias_vacaciones"))
                mTOTAL = mDIAS / 365 * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS("PVAC").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mANTIGUEDAD As Integer
        Dim mDIAS As Integer
        Dim mPORCENTAJE As Double
        Dim mTOTAL As Double
        Dim mROWS As DataRow()
        Try
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & CStr(mANTIGUEDAD) & "'")
            If mROWS.Length > 0 Then
                mDIAS = CInt(mROWS(0)("dias_vacaciones"))
                ' porcentaje_prima is read as a whole-number percent and divided by 100 below.
                mPORCENTAJE = CDbl(mROWS(0)("porcentaje_prima"))
                ' Example: 6 vacation days, 25 percent, DVIG 15, DVAC 0, DPEND 0 and a daily wage
                ' of 300 give 6 / 365 * 15 * 300 * 0.25 ≈ 18.49.
                mTOTAL = mDIAS / 365 * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPORCENTAJE / 100)
            End If
            mCONCEPTOS("PROPV").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mAUSENCIAS As Integer
        Dim mTOTAL As Double
        Try
            ' CInt rounds half to even, so a DAUS total of 2.5 counts as 2 absences and 3.5 counts
            ' as 4.
            mAUSENCIAS = CInt(mCONCEPTOS("DAUS").Total)
            ' Uses the integrated wage, not the daily wage, over the period's days minus absences.
            ' Example: 400 * (15 - 2) * 0.02 = 104.
            mTOTAL = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mAUSENCIAS) * 0.02
            mCONCEPTOS("SAR").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PERCEPCIONES Y DEDUCCIONES"
    '*******************************************
    '*******************************************
    '*******************************************
    '*******   PERCEPCIONES Y DEDUCCIONES ******
    '*******************************************
    '*******************************************
    '*******************************************
    '*******************************************

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' Both totals are reset before the loop so that running the formula again does not add
            ' to the previous sum.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' And is not short-circuiting, so TipoConcepto and Totaliza are both evaluated for
                ' every concept.
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
                ' NOGR takes every perception of class AJUSTE whether or not it has Totaliza set,
                ' so an adjustment can count in NOGR without counting in PERC.
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.ClaseCon.Trim() = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' Reset before summing for the same reason as PERC. Only deductions with Totaliza set
            ' are added.
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim() = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "NOMINA ELECTRONICA"

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCOMANDO As SqlCommand
        Dim mCONEXION As SqlConnection
        Dim mTABLA As New DataTable
        Dim mADAPTADOR As SqlDataAdapter
        Dim mSQL As String
        Try
            ' A captured CHEQ overrides the calculation. The first nonzero of Cap1, Cap2 and Cap3
            ' wins.
            If mCONCEPTOS("CHEQ").Capturado Then
                If mCONCEPTOS("CHEQ").Cap1 <> 0 Then
                    mCONCEPTOS("CHEQ").Total = mCONCEPTOS("CHEQ").Cap1
                ElseIf mCONCEPTOS("CHEQ").Cap2 <> 0 Then
                    mCONCEPTOS("CHEQ").Total = mCONCEPTOS("CHEQ").Cap2
                ElseIf mCONCEPTOS("CHEQ").Cap3 <> 0 Then
                    mCONCEPTOS("CHEQ").Total = mCONCEPTOS("CHEQ").Cap3
                ElseIf mCONCEPTOS("CHEQ").Cap1 = 0 Then
                    mCONCEPTOS("CHEQ").Total = mCONCEPTOS("CHEQ").Cap1
                End If
            Else
                ' Pay-type checks trim and upper-case the text, so the match ignores case and
                ' padding. Other pay types leave CHEQ unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    If mPERIODO.IsPtu Then
                        ' The worker key is passed as a parameter. The query only asks whether a
                        ' dbENC77 row exists for this worker with cve343 equal to 'NO'.
                        mSQL = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @CLAVE) and (T.cve343 = 'NO')"
                        mCONEXION = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                        mCONEXION.Open()
                        mCOMANDO = New SqlCommand()
                        mCOMANDO.Connection = mCONEXION
                        mCOMANDO.CommandTimeout = 180
                        mCOMANDO.CommandType = CommandType.Text
                        mCOMANDO.CommandText = mSQL
                        mCOMANDO.Parameters.AddWithValue("@CLAVE", mTRABAJADOR.Clave.Trim())
                        mADAPTADOR = New SqlDataAdapter(mCOMANDO)
                        mADAPTADOR.Fill(mTABLA)
                        ' Exactly one matching row sends the net pay to TOTA instead of CHEQ. No
                        ' row, or more than one, sends it to CHEQ.
                        If mTABLA.Rows.Count = 1 Then
                            mCONCEPTOS("TOTA").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
                        Else
                            mCONCEPTOS("CHEQ").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
                        End If
                        mCONEXION.Close()
                        mCOMANDO.Dispose()
                        mTABLA.Dispose()
                        mADAPTADOR.Dispose()
                        mCONEXION.Dispose()
                    Else
                        ' Outside PTU periods the net pay always goes to CHEQ for card and cheque
                        ' payers, with no database lookup.
                        mCONCEPTOS("CHEQ").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                ' CHEQ1 subtracts only concepts 51, 59, 65 and REDO from PERC instead of the full
                ' DEDU total. All five keys must exist in the collection.
                mCONCEPTOS("CHEQ1").Total = mCONCEPTOS("PERC").Total - (mCONCEPTOS("51").Total + mCONCEPTOS("59").Total + mCONCEPTOS("65").Total + mCONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Same capture override as CHEQ: the first nonzero capture wins, and all zeros give 0.
            If mCONCEPTOS("TOTA").Capturado Then
                If mCONCEPTOS("TOTA").Cap1 <> 0 Then
                    mCONCEPTOS("TOTA").Total = mCONCEPTOS("TOTA").Cap1
                ElseIf mCONCEPTOS("TOTA").Cap2 <> 0 Then
                    mCONCEPTOS("TOTA").Total = mCONCEPTOS("TOTA").Cap2
                ElseIf mCONCEPTOS("TOTA").Cap3 <> 0 Then
                    mCONCEPTOS("TOTA").Total = mCONCEPTOS("TOTA").Cap3
                ElseIf mCONCEPTOS("TOTA").Cap1 = 0 Then
                    mCONCEPTOS("TOTA").Total = mCONCEPTOS("TOTA").Cap1
                End If
            Else
                ' Only cash payers get a calculated TOTA. For any other pay type, TOTA keeps its
                ' current value.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    mCONCEPTOS("TOTA").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mNETO As Double
        Try
            ' Net pay is computed once, and all three payment concepts are zeroed so that only the
            ' one matching the pay type ends up nonzero.
            mNETO = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                mCONCEPTOS("TARJ").Total = mNETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = mNETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                ' An unrecognised pay type leaves CHEQ, TOTA and TARJ all at 0.
                mCONCEPTOS("TOTA").Total = mNETO
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "EXENTOS Y GRAVADOS"
    '*******************************************
    '*******************************************
    '*******************************************
    '*******      RESPONSABILIDADES       ******
    '*******************************************
    '*******************************************
    '*******************************************
    '*******************************************

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mEXENTO As Double
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mEXENTO = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' Only perceptions with a nonzero total contribute their Exento amount, so a
                ' zero-total perception with a stale exempt value is ignored.
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0 Then
                    mEXENTO += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = mEXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' A factor of 0 skips the split entirely, leaving EXDED and EXNDE at their prior
            ' values. EXEN must already be computed.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim mNODEDUCIBLE, mDEDUCIBLE As Double
                ' FactorSubcidio is a percent. Example: EXEN 1000 with a factor of 53 gives EXDED
                ' 530 and EXNDE 470.
                Dim mFACTOR As Double = gPARAMS02.FactorSubcidio / 100
                mDEDUCIBLE = mCONCEPTOS("EXEN").Total * mFACTOR
                mNODEDUCIBLE = mCONCEPTOS("EXEN").Total - mDEDUCIBLE
                mCONCEPTOS("EXDED").Total = mDEDUCIBLE
                mCONCEPTOS("EXNDE").Total = mNODEDUCIBLE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mGRAVADO1, mGRAVADO2, mGRAVADO3 As Double
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mGRAVADO1 = 0
            mGRAVADO2 = 0
            mGRAVADO3 = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' Each concept's Gravado goes into one of three buckets by its Reglamento value.
                ' Concepts with any other value are not counted in PGR1, PGR2 or PGR3.
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        mGRAVADO1 += mCONCEPTO.Gravado
                    Case 86
                        mGRAVADO2 += mCONCEPTO.Gravado
                    Case 79
                        mGRAVADO3 += mCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = mGRAVADO1
            mCONCEPTOS("PGR2").Total = mGRAVADO2
            mCONCEPTOS("PGR3").Total = mGRAVADO3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCLAVE As String
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' Reset before accumulating so that repeated runs do not add up. Spaces in the
            ' parameter list are stripped before matching.
            mCONCEPTOS("2%SN").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                mCLAVE = mCONCEPTO.Clave.Trim() & ","
                ' Here And is bitwise between InStr's Integer and the Booleans, and True is -1, so
                ' any nonzero position passes. The list is wrapped in commas and the key is
                ' searched as ",key,", so only whole keys match.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mCLAVE) And mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' The rate parameter multiplies the total directly with no division by 100,
                    ' unlike FactorSubcidio.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Day counts are copied straight from the worker record and overwrite any calculated
            ' DINCAP, DVAC and DAUS values.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card and cheque payers have CHEQ zeroed and every other pay type has TOTA zeroed.
            ' The other payment concept is left as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim()) <> 0 Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "END OF FORMULAS"
    '*******************************************
    '*******************************************
    '*******************************************
    '*******      END OF FORMULAS        ******
    '*******************************************
    '*******************************************
    '*******************************************
    '*******************************************

#End Region

End Class
