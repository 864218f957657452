' Computes payroll totals for one worker and period by reading and writing entries of a shared
' concept collection keyed by code, such as PERC, DEDU, CHEQ, EXEN and the PGR buckets. Each
' calculation reads totals that earlier ones leave in that collection, so order matters: EXEN must
' be summed before it is split, and the payment split fills CHEQ before the 01A routine subtracts
' it. Protected helpers settle captured amounts for perceptions and deductions, and one function
' reads a stored value through a stored procedure. Each routine catches its own errors, shows them
' in a message box and returns, keeping whatever totals it had already written.
Imports LORVAVEX.ESPIRIT.CALCULO.CONSULTAS.SEGURO_SOCIAL01
Imports System.Windows.Forms

Partial Public Class CLS_WELDETEC : Implements I_FORMULARIO
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Transferencia electronica del pago 
        Try
            ' Net pay is perceptions minus deductions. For example, PERC 10000 and DEDU 1500 give
            ' 8500.
            Dim NETO As Double
            With mCONCEPTOS
                NETO = .Item("PERC").Total - .Item("DEDU").Total
                ' All three payment buckets are cleared first, so only the bucket for the current
                ' payment type holds the net. A payment type outside the three handled values
                ' leaves all of them at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' The payment type is compared trimmed and upper-cased, so " cheque " still
                ' selects CHEQ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim EXENTO As Double = 0
            Dim CONCEPTO As CLS_CONCEPTO
            ' Only perceptions with a nonzero total contribute. The "P" test here is
            ' case-sensitive, unlike the upper-cased test in fnAplicaPercepciones.
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 Then
                    EXENTO = EXENTO + CONCEPTO.Exento
                End If
            Next
            ' EXEN is overwritten rather than added to, so running this again gives the same
            ' result.
            mCONCEPTOS.Item("EXEN").Total = EXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DEDUCIBLE y NO DEDUCIBLE
        Try
            With mCONCEPTOS
                'Subcidio de los empleados
                If gPARAMS02.FactorSubcidio <> 0 Then
                    ' The factor is a percentage. With EXEN 2000 and a factor of 53, EXDED gets
                    ' 1060 and EXNDE gets 940. EXEN must already be summed by
                    ' c_EXEN_EXENTOS_NOMINA_.
                    Dim factor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim deducible As Double = .Item("EXEN").Total * factor
                    Dim no_deducible As Double = .Item("EXEN").Total - deducible
                    .Item("EXDED").Total = deducible
                    .Item("EXNDE").Total = no_deducible
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim PGR1 As Double = 0
            Dim PGR2 As Double = 0
            Dim PGR3 As Double = 0
            Dim CONCEPTO As CLS_CONCEPTO
            ' Gravado amounts are grouped by tax rule into three buckets. Concepts under any other
            ' rule are ignored.
            For Each CONCEPTO In mCONCEPTOS
                Select Case CONCEPTO.Reglamento
                    Case RegImpuestos.UnDecimoTercer : PGR1 = PGR1 + CONCEPTO.Gravado
                    Case RegImpuestos.BonoHonorarios : PGR2 = PGR2 + CONCEPTO.Gravado
                    Case RegImpuestos.Pri_Vac : PGR3 = PGR3 + CONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = PGR1
            mCONCEPTOS.Item("PGR2").Total = PGR2
            mCONCEPTOS.Item("PGR3").Total = PGR3
            ' A captured PGR1 takes the first nonzero of Cap1, Cap2 and Cap3 in place of the
            ' computed sum. If all three are zero, the sum stays. PGR2 and PGR3 have no such
            ' override.
            If mCONCEPTOS.Item("PGR1").Capturado Then
                If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CADENA As String
            Dim CONCEPTO As CLS_CONCEPTO
            ' The bucket is reset before the loop, because the loop below adds to it with +=.
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                ' The key is matched whole: the list is wrapped in commas and its spaces dropped,
                ' so 2 does not match 12 and the first and last keys match too.
                CADENA = "," & CONCEPTO.Clave.Trim & ","
                ' InStr returns a position that is 0 when there is no match, so the And with the
                ' other tests is false only when the key is absent or one of the conditions fails.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", CADENA) And CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 And CONCEPTO.Totaliza) Then
                    ' With a rate of 0.02, a listed perception of 5000 adds 100.
                    mCONCEPTOS.Item("2%SN").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
          
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The worker's incapacity, vacation and absence day counts are copied into their
            ' concepts as totals.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' A card or cheque payment clears only CHEQ. Any other payment type, including an
            ' empty one, clears TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim total_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                With mCONCEPTOS
                    Dim DESPENSA As Double = .Item("50").Total

                    ' Nothing is computed unless at least one capture of 01A is nonzero.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        '' si lo capturadeo
                        Dim despensa_dodocenas As Double
                        ' Cap1 is multiplied by the exchange rate, while Cap3 is taken as already
                        ' converted. Half of the resulting 01A total becomes the base for concept
                        ' 61.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            despensa_dodocenas = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            despensa_dodocenas = .Item("01A").Total / 2
                        End If

                        ' Concept 61 takes the first nonzero capture. Otherwise it is half of 01A
                        ' minus 65A. For example, Cap1 100 at a rate of 20 gives 01A 2000, and
                        ' with 65A at 300 concept 61 becomes 700.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            .Item("61").Total = despensa_dodocenas - .Item("65A").Total
                            ' The derived amount is stored back as a capture and flagged as
                            ' captured, with an incidence recorded for the worker. Later passes
                            ' then treat it as captured.
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        If .Item("50").Cap1 <> 0 Then
                            ' This reads CHEQ, so the payment split must run before it. Cap1 is
                            ' kept as captured and only the total is reduced.
                            .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' With no capture of its own, 50 takes 61's total as Cap1 and
                            ' subtracts CHEQ. Continuing the example with CHEQ 200, 50 becomes
                            ' 500. Concept 61 must therefore be settled first.
                            .Item("50").Cap1 = .Item("61").Total
                            .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim CONCEPTO As CLS_CONCEPTO
                    For Each CONCEPTO In mCONCEPTOS
                        ' The trimmed key is searched for anywhere in the IETU concept list
                        ' string.
                        If InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim) Then

                        End If
                    Next
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#Region "/// CONCEPTOS GENERALES"


#End Region
#Region "f_SUBCEPTOS_.........................."
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            ' Only perceptions whose total is still zero are touched. Perceptions that already
            ' have a total keep their total, Exento and Gravado.
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0 Then
                    ' A captured perception takes the first nonzero capture, and falls back to
                    ' zero if none is set.
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    End If
                    CONCEPTO.Exento = 0
                    ' The perception is fully taxable only when its class is "NORMAL". Any other
                    ' class gets Gravado 0.
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The taxable part, Total minus Exento, is added onto the bucket's current value. The
            ' caller must reset the buckets first, and calling this twice for one concept counts
            ' it twice. For example, Total 3000 and Exento 1000 add 2000.
            Select Case mCONCEPTO.Reglamento
                Case RegImpuestos.UnDecimoTercer
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case RegImpuestos.BonoHonorarios
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case RegImpuestos.Pri_Vac
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        'MANEJO DE SALDOS 
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            For Each CONCEPTO In mCONCEPTOS
                ' Unlike perceptions, every deduction is processed whatever its current total, so
                ' captures overwrite existing totals.
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions that track a balance get their amount from the
                        ' saldo helper, but only when AplicaSaldos is set. Otherwise their total
                        ' is left unchanged.
                        If AplicaSaldos Then
                            If CONCEPTO.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts, so both are zeroed.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region
    Public Function Get_No_Primas_(ByVal clave_trabajador As String)
        Dim tabla As New DataTable
        Dim Vlr As Double
        Try
            ' The Using block disposes the connection even when the query throws.
            Using cnx As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnx.Open()
            Dim cmd As New SqlClient.SqlCommand
            cmd.Connection = cnx
            ' CommandTimeout is in seconds.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_Get_No_Prima_"
            cmd.Parameters.Add("@clave_trabajador", clave_trabajador)
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            da.Fill(tabla)
            cnx.Close()
            End Using
            ' Only the first row's cap1 is read. With no rows, the function returns 0.
            If tabla.Rows.Count > 0 Then
                Vlr = tabla.Rows(0).Item("cap1")
            End If
            Return Vlr
        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        End Try
    End Function
End Class
