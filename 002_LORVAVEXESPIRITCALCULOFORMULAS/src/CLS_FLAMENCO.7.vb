' Payroll formulas for one worker in one period, each taking the worker, the period and the
' collection of concepts indexed by key. Each formula reads the Totals of other concepts and
' writes its result into a target concept's Total, so no value is returned. Because results flow
' through the shared collection, call order matters: PERC and DEDU must be filled before the
' net-pay formulas, EXEN before the deductible split, and CHEQ before concept 50 in the
' foreign-currency formula. Lookups also read the global tables and parameters dbTIPOSINTEGRACION,
' gPARAMS02 and gCONFIG. Errors are shown in a message box and not rethrown, so anything written
' before the failure stays in the collection.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

#Region "PROVISIONES NO CONFIABLES"
    ''' <summary>
    ''' Writes the provision into PROPV as vacation days per year times the share of the year
    ''' covered by the DVIG, DIAS and DPEND totals, times the daily wage and the premium percentage.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim row() As DataRow
        Dim vANTIG As Integer

        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Seniority counts completed anniversaries by the period end. A worker hired in
            ' December, with a period ending the next January, gets 0 here, so vANTIG is 1.
            ' The +1 makes the first year count as 1.
            vANTIG = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The factor table is filtered by worker type and seniority. Only the first matching
            ' row is used.
            row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIG & "'")

            Dim vDiasPrimasVac As Integer
            Dim vPorcentaje_prima As Double
            Dim vTotal As Double

            If row.Length > 0 Then
                vDiasPrimasVac = CInt(row(0)("dias_vacaciones"))
                vPorcentaje_prima = CDbl(row(0)("porcentaje_prima"))

                ' Example: dias_vacaciones 6, porcentaje_prima 25, DVIG+DIAS+DPEND 15,
                ' SueldoDiario 400 gives 6/365*15*400*0.25, about 24.66.
                vTotal = vDiasPrimasVac / 365 * (mCOL_CONCEPTOS("DVIG").Total + mCOL_CONCEPTOS("DIAS").Total + mCOL_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (vPorcentaje_prima / 100)

            End If

            ' This runs even when no row matched, in which case vTotal is still 0, so PROPV is
            ' reset to 0 rather than keeping an earlier value.
            mCOL_CONCEPTOS("PROPV").Total = vTotal
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes into SAR 2% of the integrated wage over the period's days less the absence days in
    ''' DAUS. DAUS must be filled before this runs.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDIAS_AUSENTISMO As Integer = CInt(mCOL_CONCEPTOS("DAUS").Total)

            Dim total As Double

            ' Example: SueldoIntegrado 500, 15 period days, 2 absence days gives 500*13*0.02 =
            ' 130. The result can go negative if absences exceed the period's days.
            total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDIAS_AUSENTISMO) * 0.02

            mCOL_CONCEPTOS("SAR").Total = total

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#End Region
#Region "FORMULAS DE TOTALES"
    ''' <summary>
    ''' Sums into PERC every concept of type P flagged Totaliza. PERC and DEDU feed every net-pay
    ''' formula below, so this must run after all earnings are final.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' Both accumulators are reset first so a recalculation does not add onto the previous
            ' run's sums.
            mCONCEPTOS("PERC").Total = 0.0#
            ' NOGR adds up P concepts of class AJUSTE whether or not they are flagged Totaliza, so
            ' a concept can count in both sums.
            mCONCEPTOS("NOGR").Total = 0.0#
            For Each mCONCEPTO In mCONCEPTOS
                'ACUMULA LAS PERCEPCIONES
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total

                End If

                'ACUMULA EL NO GRAVABLE
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums into DEDU every concept of type D flagged Totaliza, starting from 0 so reruns do not
    ''' accumulate.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0.0#
            For Each mCONCEPTO In mCONCEPTOS
                'ACUMULA LAS DEDUCCIONES
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Decides the net amount for CHEQ. A captured value wins. Otherwise card and cheque payers get
    ''' PERC minus DEDU, except in a PTU period, where a database lookup can send the net to TOTA
    ''' instead.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim CMD As SqlCommand
        Dim CONN As SqlConnection
        Dim DTA As New DataTable
        Dim ADT As SqlDataAdapter
        Dim SQLSTRING As String

        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR

                ' A captured CHEQ takes the first nonzero of Cap1, Cap2 and Cap3. When all three
                ' are 0, the last branch sets Total to 0.
                If mCOL_CONCEPTOS("CHEQ").Capturado Then
                    If mCOL_CONCEPTOS("CHEQ").Cap1 <> 0 Then
                        mCOL_CONCEPTOS("CHEQ").Total = mCOL_CONCEPTOS("CHEQ").Cap1
                    ElseIf mCOL_CONCEPTOS("CHEQ").Cap2 <> 0 Then
                        mCOL_CONCEPTOS("CHEQ").Total = mCOL_CONCEPTOS("CHEQ").Cap2
                    ElseIf mCOL_CONCEPTOS("CHEQ").Cap3 <> 0 Then
                        mCOL_CONCEPTOS("CHEQ").Total = mCOL_CONCEPTOS("CHEQ").Cap3
                    ElseIf mCOL_CONCEPTOS("CHEQ").Cap1 = 0 Then
                        mCOL_CONCEPTOS("CHEQ").Total = mCOL_CONCEPTOS("CHEQ").Cap1
                    End If
                    'Else IF FORMA DE PAGO = TARJETA O CHEQUE
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    ' In a PTU period, the system database is queried for this worker's key with
                    ' cve343 = 'NO'. The query is parameterized, and the connection is opened per
                    ' call and released in Finally.
                    If mPERIODO.IsPtu Then
                        'NOMINA 14 (PERSONAL SIN PTU)
                        SQLSTRING = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @CLAVE) and (T.cve343 = 'NO')"
                        CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                        CONN.Open()
                        CMD = New SqlCommand
                        CMD.Connection = CONN
                        CMD.CommandTimeout = 180
                        CMD.CommandType = CommandType.Text
                        CMD.CommandText = SQLSTRING
                        CMD.Parameters.AddWithValue("@CLAVE", mTRABAJADOR.Clave.Trim)
                        ADT = New SqlDataAdapter(CMD)
                        ADT.Fill(DTA)
                        ' Exactly one matching row moves the net into TOTA and leaves CHEQ
                        ' untouched. Zero rows, or more than one, put the net into CHEQ.
                        If DTA.Rows.Count = 1 Then
                            mCOL_CONCEPTOS("TOTA").Total = mCOL_CONCEPTOS("PERC").Total - mCOL_CONCEPTOS("DEDU").Total
                        Else
                            mCOL_CONCEPTOS("CHEQ").Total = mCOL_CONCEPTOS("PERC").Total - mCOL_CONCEPTOS("DEDU").Total
                        End If
                        DTA.Dispose()
                    Else
                        mCOL_CONCEPTOS("CHEQ").Total = mCOL_CONCEPTOS("PERC").Total - mCOL_CONCEPTOS("DEDU").Total
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        Finally
            ' These locals start as Nothing, so the checks also cover the paths where no database
            ' work was done or where opening the connection failed.
            If ADT IsNot Nothing Then ADT.Dispose()
            If CMD IsNot Nothing Then CMD.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function

    'MONEDA EXTRANJERA (NOMINA NORMAL -> LOGISTICA,HONDURAS Y USA)
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' For card or cheque payers only, CHEQ1 is PERC less the totals of concepts 51, 59, 65 and
        ' REDO, not less DEDU. Other pay types leave CHEQ1 unchanged.
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mCOL_CONCEPTOS("CHEQ1").Total = mCOL_CONCEPTOS("PERC").Total - (mCOL_CONCEPTOS("51").Total + mCOL_CONCEPTOS("59").Total + mCOL_CONCEPTOS("65").Total + mCOL_CONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    'PERSONAL QUE RECIBE NOMINA EN EFECTIVO (NOMINA NORMAL LOGISTICA)
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' For cash payers, TOTA becomes PERC minus DEDU. Other pay types leave TOTA unchanged.
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mCOL_CONCEPTOS("TOTA").Total = mCOL_CONCEPTOS("PERC").Total - mCOL_CONCEPTOS("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Routes the net (PERC minus DEDU) into exactly one of TARJ, CHEQ or TOTA by pay type. The pay
    ''' type is trimmed and compared case-insensitively.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim Total As Double

        Try
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                Total = mCOL_CONCEPTOS("PERC").Total - mCOL_CONCEPTOS("DEDU").Total
                ' All three targets are cleared first, so switching a worker's pay type between
                ' runs leaves no stale amount behind. A pay type outside the three listed leaves
                ' all of them at 0.
                mCOL_CONCEPTOS("CHEQ").Total = 0.0#
                mCOL_CONCEPTOS("TOTA").Total = 0.0#
                mCOL_CONCEPTOS("TARJ").Total = 0.0#

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    mCOL_CONCEPTOS("TARJ").Total = Total

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    mCOL_CONCEPTOS("CHEQ").Total = Total

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    mCOL_CONCEPTOS("TOTA").Total = Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mCONCEPTO As CLS_CONCEPTO
        Dim gEXENTOS As Double

        Try
            ' Adds up the Exento of every P concept with a nonzero Total, regardless of Totaliza.
            ' Exento must already be set on each concept, for example by fnAplicaPercepciones.
            gEXENTOS = 0.0#
            For Each mCONCEPTO In mCONCEPTOS
                'ACUMULA LOS EXENTOS 
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0.0# Then
                    gEXENTOS += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = gEXENTOS
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_CONCEPTOS = mCONCEPTOS
            ' The factor is a percentage. Example: EXEN 1000 with FactorSubcidio 60 gives EXDED
            ' 600 and EXNDE 400. With a factor of 0, EXDED and EXNDE keep whatever they held
            ' before.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim Fact As Double = gPARAMS02.FactorSubcidio / 100
                Dim Deducible As Double = mCOL_CONCEPTOS("EXEN").Total * Fact
                Dim NoDeducible As Double = mCOL_CONCEPTOS("EXEN").Total - Deducible
                mCOL_CONCEPTOS("EXDED").Total = Deducible
                mCOL_CONCEPTOS("EXNDE").Total = NoDeducible
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mCONCEPTO As CLS_CONCEPTO
        Dim anexo1 As Double
        Dim anexo2 As Double
        Dim anexo3 As Double

        Try
            anexo1 = 0.0#
            anexo2 = 0.0#
            anexo3 = 0.0#
            ' Groups the Gravado of all concepts by their Reglamento code into three sums.
            ' Concepts with any other code are ignored, and the concept type is not checked.
            For Each mCONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento

                    Case 80  'ANEXO I, II ,III (MENOS)
                        anexo1 += mCONCEPTO.Gravado
                    Case 86
                        anexo2 += mCONCEPTO.Gravado
                    Case 79
                        anexo3 += mCONCEPTO.Gravado


                End Select
            Next
            ' The buckets are overwritten, not added to, unlike fnREGLAMENTO_IMPUESTOS, which
            ' accumulates into the same three concepts.
            mCONCEPTOS("PGR1").Total = anexo1
            mCONCEPTOS("PGR2").Total = anexo2
            mCONCEPTOS("PGR3").Total = anexo3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mCONCEPTO As CLS_CONCEPTO
        Dim TMP_CVE_CONCEPTO As String

        Try
            ' Reset so the per-concept additions below start from 0 on each run.
            mCONCEPTOS("2%SN").Total = 0.0#
            For Each mCONCEPTO In mCONCEPTOS
                ' Matching is on whole keys bounded by commas, with spaces ignored, so the
                ' last key in Conceptos2pSn needs no comma of its own.
                TMP_CVE_CONCEPTO = "," & mCONCEPTO.Clave.Trim & ","
                ' InStr returns a position, not a Boolean. Under Option Strict Off, And works
                ' bitwise with True as -1, so any nonzero position combined with three True
                ' conditions stays nonzero and passes.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", TMP_CVE_CONCEPTO) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' Example: a qualifying concept of 1000 with a rate parameter of 0.02 adds 20
                    ' to 2%SN.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Loads the day counts straight from the worker record and zeroes the net-pay concept
            ' that applies to the worker's pay type.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DIAS").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo


            ' Any pay type other than card or cheque, including cash or an empty value, zeroes
            ' TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim diasMes As Integer
        Dim Sueldo01A As Double
        Dim SueldoPesos As Double

        Try

            mCOL_CONCEPTOS = mCONCEPTOS
            diasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Sueldo01A = mCOL_CONCEPTOS("50").Total
            ' Nothing is changed unless at least one capture field of 01A is nonzero.
            If mCOL_CONCEPTOS("01A").Cap1 <> 0 Or mCOL_CONCEPTOS("01A").Cap2 <> 0 Or mCOL_CONCEPTOS("01A").Cap3 <> 0 Then
                If mCOL_CONCEPTOS("01A").Cap1 <> 0 Then
                    ' Cap1 is converted with the exchange rate, while Cap3 is taken as already
                    ' converted. With only Cap2 set, 01A's Total is left as is and SueldoPesos
                    ' stays 0. Example: Cap1 1000 and TipoCambio 18 give 18000, so SueldoPesos is
                    ' 9000.
                    mCOL_CONCEPTOS("01A").Total = mCOL_CONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    SueldoPesos = mCOL_CONCEPTOS("01A").Total / 2
                ElseIf mCOL_CONCEPTOS("01A").Cap3 <> 0 Then
                    mCOL_CONCEPTOS("01A").Total = mCOL_CONCEPTOS("01A").Cap3
                    SueldoPesos = mCOL_CONCEPTOS("01A").Total / 2
                End If

                If mCOL_CONCEPTOS("61").Cap1 <> 0 Then
                    mCOL_CONCEPTOS("61").Total = mCOL_CONCEPTOS("61").Cap1
                ElseIf mCOL_CONCEPTOS("61").Cap2 <> 0 Then
                    mCOL_CONCEPTOS("61").Total = mCOL_CONCEPTOS("61").Cap2
                ElseIf mCOL_CONCEPTOS("61").Cap3 <> 0 Then
                    mCOL_CONCEPTOS("61").Total = mCOL_CONCEPTOS("61").Cap3
                Else
                    ' Continuing the example: with 65A at 500, concept 61 becomes 9000 - 500 =
                    ' 8500.
                    mCOL_CONCEPTOS("61").Total = (SueldoPesos) - mCOL_CONCEPTOS("65A").Total
                    ' Storing the computed value in Cap1 and marking it captured makes the next
                    ' run take the Cap1 branch above. The value then stays fixed instead of being
                    ' recomputed, and InsertIncidencia records it for the worker.
                    mCOL_CONCEPTOS("61").Cap1 = mCOL_CONCEPTOS("61").Total
                    mCOL_CONCEPTOS("61").Capturado = True
                    mCOL_CONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                If mCOL_CONCEPTOS("50").Cap1 <> 0 Then
                    ' Cap1 keeps the captured amount and is saved as an incidence, while the
                    ' total is Cap1 less CHEQ. CHEQ must hold its final value before this runs.
                    mCOL_CONCEPTOS("50").Total = mCOL_CONCEPTOS("50").Cap1 - mCOL_CONCEPTOS("CHEQ").Total
                    mCOL_CONCEPTOS("50").Capturado = True
                    mCOL_CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf mCOL_CONCEPTOS("50").Cap2 <> 0 Then
                    mCOL_CONCEPTOS("50").Total = mCOL_CONCEPTOS("50").Cap2
                ElseIf mCOL_CONCEPTOS("50").Cap3 <> 0 Then
                    mCOL_CONCEPTOS("50").Total = mCOL_CONCEPTOS("50").Cap3
                Else
                    ' With nothing captured, 50 is seeded from 61, so in the example Cap1 becomes
                    ' 8500 and Total becomes 8500 less CHEQ. The seeded Cap1 is recorded the same
                    ' way as for 61.
                    mCOL_CONCEPTOS("50").Cap1 = (mCOL_CONCEPTOS("61").Total)
                    mCOL_CONCEPTOS("50").Total = mCOL_CONCEPTOS("50").Cap1 - mCOL_CONCEPTOS("CHEQ").Total
                    mCOL_CONCEPTOS("50").Capturado = True
                    mCOL_CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function


#End Region

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds one concept's taxable part (Total minus Exento) into the PGR bucket for its
            ' Reglamento code. The caller must zero the buckets first and call this once per
            ' concept, because a repeated call counts the concept twice.
            Select Case mCONCEPTO.Reglamento
                Case 80  'ANEXO I, II ,III (MENOS)
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO


        Try
            ' Fills in P concepts that no formula has set yet. Concepts whose Total is already
            ' nonzero are skipped, so computed results are kept.
            For Each mCONCEPTO In mCONCEPTOS


                'PERCEPCIONES
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3. A concept
                    ' that was not captured stays at 0.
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
                    End If

                    mCONCEPTO.Exento = 0
                    ' Exento and Gravado are reset for every zero-total P concept. The class must
                    ' equal "NORMAL" exactly, with no trim and case-sensitive, for the Total to
                    ' count as taxable; any other class gives a Gravado of 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub


End Class
