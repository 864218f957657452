' Payroll formula routines for this partial class: each c_ function takes a worker, a period and
' the collection of concepts keyed by code, and writes its results into the Total of named
' concepts such as DEDU, CHEQ, TARJ, TOTA, EXEN and SGIRO. The routines share state only through
' that collection and the global gPARAMS02 parameters, so call order matters: DEDU must be summed
' before the net-pay routines read it, EXEN before c_EXEN_DEDUCIBLE_ splits it, and CHEQ before
' c_01A_DIVISAS_EXTRANJERAS_ derives concept 50. The protected subs fill perception and deduction
' totals from the captured values Cap1, Cap2 and Cap3, taken in that priority. The formula
' routines and subs catch their own errors and show them in a message box, so a failing step
' leaves any earlier writes in place and the run continues. fnUltimoAniversario works out the most
' recent anniversary of a hire date.
Imports LorvavexDAL
Imports System.Windows.Forms
Imports System.Globalization

Partial Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

    ''' <summary>
    ''' Rebuilds DEDU as the sum of Total over every concept whose trimmed type is exactly "D" and
    ''' which is flagged Totaliza; the type test is case-sensitive here, unlike
    ''' fnAplicaSaldoSyDeducciones, which upper-cases it.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCTO As CLS_CONCEPTO

            With mCONCEPTOS
                ' Zeroing DEDU before the loop means a repeated call recomputes the sum instead of
                ' adding onto the previous one.
                .Item("DEDU").Total = 0
                For Each mCTO In mCONCEPTOS
                    If (mCTO.TipoConcepto.Trim = "D" And mCTO.Totaliza) Then
                        .Item("DEDU").Total += mCTO.Total
                    End If
                Next

            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must already be summed for this run.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TOTAL As Double

            With mCONCEPTOS
                TOTAL = .Item("PERC").Total - .Item("DEDU").Total
                ' All three payout concepts are cleared first, so exactly one of them ends up
                ' holding the net, and a pay type other than the three matched below leaves all of
                ' them at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' Pay type is trimmed and upper-cased before comparing, so " cheque " matches
                ' CHEQUE. Example: PERC 10000 and DEDU 2500 with pay type cheque give CHEQ 7500,
                ' with TARJ and TOTA at 0. A negative net is written as it is.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same routing of net pay as c_CHEQ_NOMINA_ELECTRONICA_, with an overdraft step run before it.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TOTAL As Double
            Dim ID As Integer
            Dim mTOTAL As Double


            With mCONCEPTOS
                TOTAL = .Item("PERC").Total - .Item("DEDU").Total

                ' The overdraft record is created whenever DEDU is nonzero, whatever the sign of
                ' the net; the returned ID is not used afterwards. When DEDU is zero, SGIRO is
                ' left with whatever value it already had.
                If .Item("DEDU").Total <> 0 Then
                    ID = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, TOTAL, mPERIODO.Clave.Trim)
                    ' SGIRO holds the overdraft as a positive amount. Example: PERC 1000 and DEDU
                    ' 1200 give a net of -200, so SGIRO becomes 200 while the payout concept still
                    ' receives -200.
                    If TOTAL < 0 Then
                        mTOTAL = TOTAL * -1
                        .Item("SGIRO").Total = mTOTAL
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If


                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only card and cheque workers get CHEQ1, computed as PERC less the totals of concepts 51, 59,
    ''' 65 and REDO; for other pay types CHEQ1 keeps its previous value rather than being zeroed.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    ' Example: PERC 9000, with 51 at 500, 59 at 300, 65 at 200 and REDO at 0,
                    ' gives CHEQ1 8000.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only cash workers have TOTA written; for any other pay type TOTA is left untouched, so
    ''' c_CHEQ_NOMINA_ELECTRONICA_ or a reset elsewhere decides its value.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums Exento over perception concepts with a nonzero Total, plus concept "49" whatever its
    ''' type or total, and overwrites EXEN with the result.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim TOTAL As Double

            TOTAL = 0
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P" And Not mCONCEPTO.Total = 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    TOTAL += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = TOTAL
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits EXEN into a deductible part and a non-deductible remainder using FactorSubcidio as a
    ''' percentage, so EXEN must be computed first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' With a factor of zero, EXDED and EXNDE are not written at all and keep their
                ' earlier values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim FACTOR As Double
                    Dim EXDEDU As Double
                    Dim EXNODED As Double

                    ' Example: factor 40 and EXEN 1000 give FACTOR 0.4, EXDED 400 and EXNDE 600;
                    ' the two parts always add back to EXEN.
                    FACTOR = gPARAMS02.FactorSubcidio / 100
                    EXDEDU = .Item("EXEN").Total * FACTOR
                    EXNODED = .Item("EXEN").Total - EXDEDU
                    .Item("EXDED").Total = EXDEDU
                    .Item("EXNDE").Total = EXNODED
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the same three arguments on to GENERA_PERCEPCION_GRAVADA_ and adds only the error
    ''' message around it.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Accumulates the payroll-tax amount and its base from a configured list of concept keys, and
    ''' an IETU base from a second list, in a single pass over the collection.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim CTO As CLS_CONCEPTO
            Dim CLAVE As String


            With mCONCEPTOS
                ' The three targets are cleared first because the loop below only adds to them.
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0

                For Each CTO In mCONCEPTOS
                    ' Commas on both sides stop a key matching the start or end of a longer key
                    ' in the comma-separated list, so ",1," is found in neither ",10," nor ",11,".
                    CLAVE = "," & CTO.Clave.Trim() & ","
                    ' A concept counts toward 2%SN only if its key is in Conceptos2pSn (spaces
                    ' removed), its type is "P", its total is nonzero and it is flagged Totaliza.
                    ' The rate is applied as a plain multiplier, not divided by 100 as
                    ' FactorSubcidio is. Example: a total of 5000 adds 5000 to B2%N and 5000 times
                    ' the rate to 2%SN.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", CLAVE) And CTO.TipoConcepto.Trim = "P" And Not CTO.Total = 0 And CTO.Totaliza Then
                        .Item("2%SN").Total += CTO.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += CTO.Total
                    End If

                    ' The IETU list is matched the same way, and counts
                    ' concepts of any type.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", CLAVE) <> 0 Then
                        .Item("BIETU").Total += CTO.Total
                    End If
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence day counts into DINCAP and DAUS, then zeros the
    ''' payout. Card and cheque workers both have CHEQ zeroed, and any other pay type, an empty one
    ''' included, has TOTA zeroed.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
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


    ''' <summary>
    ''' Derives the foreign-currency income 01A, concept 61 and the deposit concept 50 from captured
    ''' values, and stores derived figures back as captures so that later runs reuse them.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mPERIODO
                    Dim DIAS As Integer
                    Dim DIASPAGO As Double
                    Dim MONEDA As Double

                    'Depósito
                    'Este campo se utiliza solo para calcular el complemento (Monto total - Cheque)
                    'MONTO TOTAL
                    'DIAS
                    'DIAS DE PAGO DE LA QUINCENA PARA EL CALCULO DEL DEPOSITO
                    'FORMULARIO SFO
                    'NETO EN DIVISAS

                    DIAS = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                    DIASPAGO = mCONCEPTOS.Item("50").Total
                    ' Nothing happens unless 01A has at least one nonzero capture. When only Cap2
                    ' is set, the block is entered but 01A's total is left unchanged and MONEDA
                    ' stays 0.
                    If Not mCONCEPTOS.Item("01A").Cap1 = 0 Or Not mCONCEPTOS.Item("01A").Cap2 = 0 Or Not mCONCEPTOS.Item("01A").Cap3 = 0 Then
                        ' Cap1 is an amount in foreign currency converted with TipoCambio; Cap3 is
                        ' taken as already converted. MONEDA is half of the resulting total.
                        If Not mCONCEPTOS.Item("01A").Cap1 = 0 Then
                            mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                            MONEDA = mCONCEPTOS.Item("01A").Total / 2
                        ElseIf Not mCONCEPTOS.Item("01A").Cap3 = 0 Then
                            mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap3
                            MONEDA = mCONCEPTOS.Item("01A").Total / 2
                        End If
                        ' The first nonzero capture of concept 61 wins; only when none is set is
                        ' 61 derived as MONEDA less 65A.
                        If Not mCONCEPTOS.Item("61").Cap1 = 0 Then
                            mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap1
                        ElseIf Not mCONCEPTOS.Item("61").Cap2 = 0 Then
                            mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap2
                        ElseIf Not mCONCEPTOS.Item("61").Cap3 = 0 Then
                            mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap3
                        Else
                            ' The derived figure is saved as Cap1, marked captured and recorded as
                            ' an incidence for the worker, so the next run takes the Cap1 branch
                            ' instead of recomputing. Example: Cap1 1000 on 01A and TipoCambio 17
                            ' give 01A 17000 and MONEDA 8500; with 65A at 500, concept 61 becomes
                            ' 8000.
                            mCONCEPTOS.Item("61").Total = MONEDA - mCONCEPTOS.Item("65A").Total
                            mCONCEPTOS.Item("61").Cap1 = mCONCEPTOS.Item("61").Total
                            mCONCEPTOS.Item("61").Capturado = True
                            mCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If


                        If Not mCONCEPTOS.Item("50").Cap1 = 0 Then
                            ' Cap1 holds the full amount and the total is Cap1 less CHEQ. CHEQ must
                            ' already hold this run's cheque amount, and the stored capture keeps
                            ' the full figure.
                            mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                            mCONCEPTOS.Item("50").Capturado = True
                            mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf Not mCONCEPTOS.Item("50").Cap2 = 0 Then
                            ' A Cap2 or Cap3 value is used as the final total, with no cheque
                            ' subtraction and no incidence written.
                            mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap2
                        ElseIf Not mCONCEPTOS.Item("50").Cap3 = 0 Then
                            mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap3
                        Else
                            ' With no capture, the full amount is seeded from 61 and the deposit
                            ' is that amount less CHEQ. Continuing the example, 61 at 8000 and
                            ' CHEQ at 3000 give Cap1 8000 and a total of 5000.
                            mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("61").Total
                            mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                            mCONCEPTOS.Item("50").Capturado = True
                            mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End With
            End With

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


    ''' <summary>
    ''' Fills perception concepts (type "P" in any case) whose total is still zero from their first
    ''' nonzero capture when they are flagged Capturado. Concepts that already have a nonzero total
    ''' are skipped entirely, including their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        If Not mCONCEPTO.Cap1 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf Not mCONCEPTO.Cap2 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf Not mCONCEPTO.Cap3 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    ' For every zero-total perception that is visited, Exento is reset to 0 and
                    ' the whole total counts as Gravado only when ClaseCon is exactly "NORMAL";
                    ' any other class leaves Gravado at 0.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Adds a concept's taxable part, Total less Exento, to PGR1, PGR2 or PGR3 for Reglamento 80,
    ''' 86 or 79; any other value adds nothing. Because it only accumulates, the caller has to zero
    ''' those totals before calling it once per concept. Example: Total 3000, Exento 1200 and
    ''' Reglamento 86 add 1800 to PGR2.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80 'Reglamento ISR
                        .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 86
                        .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 79
                        .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)


                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the totals of deduction concepts: captured ones take their first nonzero capture, or 0
    ''' when none is set, whatever total they already had. Uncaptured ones that manage a balance are
    ''' recalculated through fnCALCULaSALDoCONCEPTo only when AplicaSaldos is true; otherwise they
    ''' keep their total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal AplicaSaldos As Boolean, _
                                   ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If Not mCONCEPTO.Cap1 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf Not mCONCEPTO.Cap2 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf Not mCONCEPTO.Cap3 = 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry an exempt or taxed part, so both are always reset to
                    ' zero for every concept of type "D".
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#Region "SFO-012 Aniversario"
    ''' <summary>
    ''' Returns this year's anniversary of the hire date if it has already passed, otherwise last
    ''' year's; only the month and day of FechaIngreso are used.
    ''' </summary>
    Public Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim Dias As Integer
        Dim mFecha As Date
        Dim FechaIng As String
        Dim mMes As Integer
        Dim Day As Integer

        mMes = FechaIngreso.Month
        Day = FechaIngreso.Day

        ' A 29 February hire date becomes 28 February in a year that is not a leap year, so that
        ' the date can be parsed.
        If (mMes = 2 And Day = 29) Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                FechaIng = (Day - 1) & "/" & mMes & "/" & Date.Now.Year.ToString
            Else

                FechaIng = Day & "/" & mMes & "/" & Date.Now.Year.ToString
            End If
        Else
            FechaIng = Day & "/" & mMes & "/" & Date.Now.Year.ToString
        End If

        ' The text is read as "day/month/year" whatever the current culture.
        mFecha = DateTime.ParseExact(FechaIng, "d/M/yyyy", CultureInfo.InvariantCulture)

        ' The anniversary is at midnight, so it counts as passed only when at least one whole day
        ' has elapsed; on the anniversary day itself the difference is 0 and the previous year's
        ' date is returned. Example: a 15 March hire date checked in June gives 15 March of this
        ' year, and checked in February gives 15 March of last year.
        Dias = DateDiff(DateInterval.Day, mFecha, Date.Now)

        If Dias > 0 Then
            Return mFecha
        Else
            ' Last year's date is built the same way, with its own leap-year check, because the
            ' previous year may differ from the current one.
            If (mMes = 2 And Day = 29) Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    FechaIng = (Day - 1) & "/" & mMes & "/" & Date.Now.Year - 1
                Else

                    FechaIng = Day & "/" & mMes & "/" & Date.Now.Year - 1
                End If
            Else
                FechaIng = Day & "/" & mMes & "/" & Date.Now.Year - 1
            End If

            Return DateTime.ParseExact(FechaIng, "d/M/yyyy", CultureInfo.InvariantCulture)
        End If
    End Function
#End Region
End Class
