' Payroll formulas for one worker and pay period. Each one reads and writes concept totals by key
' in the shared CLS_COLLECTION_CONCEPTOS, so results pass between routines through that collection
' rather than through return values. Several depend on totals set by others: net pay uses PERC and
' DEDU, the deductible split uses EXEN, and the foreign-currency routine subtracts CHEQ, so those
' sources must be computed first. Helper routines fill perception and deduction totals from
' captured values, route taxable amounts into the PGR buckets by regulation number, and find the
' latest work anniversary. Apart from fnUltimoAniversario, each routine catches its own exceptions
' and shows them in a message box, so a failure leaves earlier writes in place and is not raised
' to the caller.
Imports System.Runtime.InteropServices
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraLogic
Imports MinetraLogic.MODDECLARATION
Imports MinetraLogic.ADOPARAMETER
Imports MinetraLogic.ADOCOMMAND
Imports MinetraLogic.ADOPARAMETER.ADOPARAMETER
Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO

#Region "Declaracion Formulas del formulario"

    ''' <summary>
    ''' Rebuilds DEDU from zero. It adds the Total of each concept whose trimmed type is exactly "D"
    ''' and whose Totaliza flag is set. The check is case-sensitive here, unlike the ToUpper check
    ''' in fnAplicaSaldoSyDeducciones. It must run after deduction totals are final and before
    ''' anything that reads DEDU.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SubTotalPercepciones As Double
        Dim lobjconcepto As CLS_CONCEPTO

        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each lobjconcepto In mCONCEPTOS
                If lobjconcepto.TipoConcepto.Trim = "D" And lobjconcepto.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += lobjconcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is perceptions less deductions. PERC 8000 and DEDU 1500 give 6500, and
                ' the net goes negative when deductions exceed perceptions.
                Dim SubTotalPercepciones As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three payment targets are cleared first so that only the one matching the
                ' payment type holds the net. A type other than TARJETA, CHEQUE or EFECTIVO leaves
                ' all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The payment type is trimmed and upper-cased before comparison, so " tarjeta "
                ' matches.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = SubTotalPercepciones
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = SubTotalPercepciones
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = SubTotalPercepciones
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same distribution as c_CHEQ_NOMINA_ELECTRONICA_, preceded by an overdraft step whenever any
    ''' deductions exist.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim SubTotalPercepciones As Double = .Item("PERC").Total - .Item("DEDU").Total
                'CREA SOBREGIRO
                Dim inRegs As Integer
                ' When DEDU is zero, no overdraft is created and SGIRO keeps whatever value it
                ' already had. Otherwise CreaSobreGiro receives the worker key, the current
                ' sequence, the signed net and the period key.
                If .Item("DEDU").Total <> 0 Then
                    inRegs = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, SubTotalPercepciones, mPERIODO.Clave.Trim)
                    ' SGIRO holds the shortfall as a positive amount. PERC 1000 and DEDU 1200 give
                    ' a net of -200, so SGIRO becomes 200, while the payment concept below still
                    ' receives -200.
                    If SubTotalPercepciones < 0 Then
                        Dim mSubTotalPercepciones As Double = SubTotalPercepciones * -1
                        .Item("SGIRO").Total = mSubTotalPercepciones
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = SubTotalPercepciones
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = SubTotalPercepciones
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = SubTotalPercepciones
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or check payees only, CHEQ1 is PERC less concepts 51, 59, 65 and REDO, not less
    ''' DEDU. Other payment types leave CHEQ1 unchanged. With PERC 10000, 51 at 500, 59 at 300, 65
    ''' at 200 and REDO at 0, CHEQ1 is 9000.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For cash payees only, TOTA is set to PERC less DEDU. Other payees leave TOTA untouched, so
    ''' it keeps any earlier value.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sums the Exento amounts of qualifying concepts into EXEN, replacing its previous value
    ''' rather than adding to it.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConcepto As CLS_CONCEPTO
            Dim valEXEN As Double = 0
            ' VB's And binds tighter than Or, so a concept counts when it is a nonzero "P"
            ' concept, or when its key is "49" regardless of type or total. Both And and Or
            ' evaluate all their operands.
            For Each oConcepto In mCONCEPTOS
                'Total de exentos
                If oConcepto.TipoConcepto.Trim = "P" And oConcepto.Total <> 0 Or oConcepto.Clave.Trim = "49" Then valEXEN += oConcepto.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = valEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and the rest (EXNDE), using FactorSubcidio as a
    ''' percentage. EXEN must already be computed by c_EXEN_EXENTOS_NOMINA_.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' A zero factor exits before writing anything, so EXDED and EXNDE keep their
                ' previous values instead of being zeroed.
                If gPARAMS02.FactorSubcidio = 0 Then Exit Function
                ' A factor of 53 with EXEN 1000 gives EXDED 530 and EXNDE 470. The two parts
                ' always add back to EXEN.
                Dim FactorDeducible As Double = gPARAMS02.FactorSubcidio / 100
                Dim ValorDeducible As Double = .Item("EXEN").Total * FactorDeducible
                Dim valorNoDeducible As Double = .Item("EXEN").Total - ValorDeducible

                .Item("EXDED").Total = ValorDeducible
                .Item("EXNDE").Total = valorNoDeducible
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to GENERA_PERCEPCION_GRAVADA_ with the same arguments, adding only the error
    ''' message around the call.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the payroll-tax concept 2%SN, its base B2%N and the IETU base BIETU, all rebuilt
    ''' from zero on each call.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lobjconcepto As CLS_CONCEPTO
            Dim DosPorCiento As Double

            mCONCEPTOS.Item("2%SN").Total = 0 'INICIALIZA
            mCONCEPTOS.Item("B2%N").Total = 0 'INICIALIZA
            mCONCEPTOS.Item("BIETU").Total = 0 'INICIALIZA

            For Each lobjconcepto In mCONCEPTOS
                ' The list is wrapped in commas and searched for ",key,", so only a whole entry
                ' of Conceptos2pSn matches, the last one included.
                Dim clave As String = lobjconcepto.Clave.Trim & ","

                ' Removing spaces lets the configured list be written as "01, 02". InStr returns a
                ' position or 0, and under VB's And the Boolean True (-1) keeps that position. The
                ' test is therefore nonzero only when the key is listed and the concept is a
                ' nonzero, totalizing "P" concept.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & clave) And lobjconcepto.TipoConcepto.Trim = "P" And
                        lobjconcepto.Total <> 0 And lobjconcepto.Totaliza = True) Then

                    ' The rate is applied concept by concept and accumulated. With a rate of 0.02,
                    ' totals of 5000 and 3000 add 100 and 60 to 2%SN and 8000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += (lobjconcepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += lobjconcepto.Total
                End If

                ' The IETU base matches the whole key within the comma-separated list, with no type
                ' or Totaliza check, so any concept whose key is listed adds its total.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & lobjconcepto.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += lobjconcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies the worker's incapacity and absence day counts into DINCAP and DAUS, then zeroes the
    ''' payment concept that would otherwise carry the net.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and check payees have CHEQ zeroed. Every other type, including cash and
            ' unrecognised ones, has TOTA zeroed. TARJ is not touched here.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the foreign-currency amount 01A, derives concept 61 from half of it, and derives
    ''' concept 50 from 61. This happens only when 01A has some captured value; with all three of
    ''' its captures at zero, nothing is changed.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' In the nested With blocks, .Item refers to the innermost one, the concept
            ' collection. The worker and period are referenced by name.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim diasdelmes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim ValorTotal50 As Double
                        Dim salup As Double
                        ValorTotal50 = .Item("50").Total

                        'ACTUALIZACIÓN 27/12/2006
                        '01/04/2007
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                            If .Item("01A").Cap1 <> 0 Then
                                ' Cap1 is multiplied by TipoCambio, while Cap2 or Cap3 is taken as is.
                                ' With Cap1 500 and TipoCambio 20, the total is 10000 and salup is
                                ' 5000.
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            ElseIf .Item("01A").Cap2 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                            End If
                            ' salup is half of the 01A total set above, and it is used only when
                            ' 61 has no capture.
                            salup = .Item("01A").Total / 2
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' Continuing the example above with 65A at 1000, 61 becomes 4000.
                                ' The result is written back into Cap1, marked captured and passed
                                ' to InsertIncidencia with the worker key. A later run then finds
                                ' Cap1 nonzero and reuses this value instead of recomputing it.
                                .Item("61").Total = salup - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            If .Item("50").Cap1 <> 0 Then
                                ' Total is Cap1 less CHEQ; Cap1 itself is kept as stored.
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' With no capture on 50, Cap1 takes 61's total and CHEQ is
                                ' subtracted: 61 at 4000 and CHEQ at 1500 give 2500. CHEQ must be
                                ' set before this call. The stored Cap1 sends later runs through
                                ' the first branch.
                                .Item("50").Cap1 = .Item("61").Total
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tests each concept key against ConceptosIETU with a plain substring InStr, but the matched
    ''' branch is empty, so no concept is changed. The IETU base itself is built in
    ''' c_DOS_POR_CIENTO_SN_.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lobjconcepto As CLS_CONCEPTO
            For Each lobjconcepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, lobjconcepto.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Funciones de percepciones y deducciones"

    ''' <summary>
    ''' Fills perceptions whose total is still zero. A captured concept takes the first nonzero of
    ''' Cap1, Cap2 and Cap3. Each such concept gets Exento 0, and gets Gravado equal to its total
    ''' only when ClaseCon is exactly "NORMAL". Perceptions already carrying a total are left as
    ''' they are.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal Operacion As String)
        Try
            Dim oConcepto As CLS_CONCEPTO
            Dim bolMostrarMensaje As Boolean = True
            For Each oConcepto In mCONCEPTOS
                ' A captured concept with all three captures at zero stays at 0. An uncaptured one
                ' keeps Total 0 but still has Exento and Gravado reset.
                If oConcepto.TipoConcepto.Trim.ToUpper = "P" And oConcepto.Total = 0 Then
                    If oConcepto.Capturado = True Then
                        If oConcepto.Cap1 <> 0 Then
                            oConcepto.Total = oConcepto.Cap1
                        ElseIf oConcepto.Cap2 <> 0 Then
                            oConcepto.Total = oConcepto.Cap2
                        ElseIf oConcepto.Cap3 <> 0 Then
                            oConcepto.Total = oConcepto.Cap3
                        Else
                            oConcepto.Total = 0
                        End If
                    End If
                    oConcepto.Exento = 0
                    oConcepto.Gravado = IIf(oConcepto.ClaseCon = "NORMAL", oConcepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Adds a concept's taxable part, Total less Exento, to PGR1, PGR2 or PGR3 for regulation
    ''' numbers 80, 86 and 79; any other number adds nothing. Total 1200 with Exento 200 adds 1000.
    ''' Because it accumulates, the buckets must be zeroed before the first call of a run.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Handles each deduction ("D", any case). A captured one takes the first nonzero of Cap1, Cap2
    ''' and Cap3, overwriting any existing total. An uncaptured one goes to fnCALCULaSALDoCONCEPTo
    ''' only when AplicaSaldos is true and it handles balances; otherwise it keeps its total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal AplicaSaldos As Boolean,
                                         ByVal Operacion As String)
        Try
            Dim oConcepto As CLS_CONCEPTO

            For Each oConcepto In mCONCEPTOS
                If oConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If oConcepto.Capturado = True Then
                        If oConcepto.Cap1 <> 0 Then
                            oConcepto.Total = oConcepto.Cap1
                        ElseIf oConcepto.Cap2 <> 0 Then
                            oConcepto.Total = oConcepto.Cap2
                        ElseIf oConcepto.Cap3 <> 0 Then
                            oConcepto.Total = oConcepto.Cap3
                        Else
                            oConcepto.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If oConcepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(oConcepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Exento and Gravado are zeroed for each deduction, whichever branch was
                    ' taken.
                    oConcepto.Exento = 0
                    oConcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso on or before today. That is the same day and
    ''' month in the current year, or in the previous year if this year's date is still ahead.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mDate As Date
        Dim mDay As Integer
        Dim mMonth As Integer
        Dim mDateStr As String

        mMonth = FechaIngreso.Month
        mDay = FechaIngreso.Day
        ' A 29 February hire date becomes 28 February in a non-leap year, since that date cannot
        ' be built otherwise and ParseExact would throw.
        If mMonth = 2 And mDay = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                mDateStr = CStr(mDay - 1) & "/" & CStr(mMonth) & "/" & Date.Now.Year.ToString
            Else
                mDateStr = CStr(mDay) & "/" & CStr(mMonth) & "/" & Date.Now.Year.ToString
            End If
        Else
            mDateStr = CStr(mDay) & "/" & CStr(mMonth) & "/" & Date.Now.Year.ToString
        End If
        ' The string is built day first and is parsed with that exact day/month/year pattern.
        mDate = Date.ParseExact(mDateStr, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim mDias As Integer
        ' DateDiff counts whole days from the anniversary at midnight to now, so an anniversary
        ' falling today gives 0 and is returned.
        mDias = DateDiff(DateInterval.Day, mDate, Date.Now)
        If mDias >= 0 Then
            Return mDate
        Else
            ' This year's date is still ahead, so the same construction is repeated for last year,
            ' with the same leap-year adjustment. For someone hired mid-March and run in January,
            ' this gives mid-March of last year.
            If mMonth = 2 And mDay = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    mDateStr = CStr(mDay - 1) & "/" & CStr(mMonth) & "/" & CStr(Date.Now.Year - 1)
                Else
                    mDateStr = CStr(mDay) & "/" & CStr(mMonth) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                mDateStr = CStr(mDay) & "/" & CStr(mMonth) & "/" & CStr(Date.Now.Year - 1)
            End If
            Return Date.ParseExact(mDateStr, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function
#End Region

End Class
