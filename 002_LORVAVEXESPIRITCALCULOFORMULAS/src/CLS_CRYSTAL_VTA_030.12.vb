' Computes payroll-style concept totals on a shared collection keyed by code strings, together
' with global parameters in gPARAMS02. Each c_ method reads the Total, Cap1 to Cap3 and flags of
' some entries and writes others, so results depend on call order: DEDU must be summed before net
' pay is split by payment type, EXEN before its deductible split, and CHEQ before 01A reads it.
' The protected helpers fill perception and deduction totals from captured values or balances, and
' they accumulate taxable amounts by rule code. Each method catches its own exceptions and shows
' them in a message box, and any totals already written stay in place. The c_ functions declare no
' return type and have no Return, so their only result is what they write into the collection.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_VTA_030 : Implements I_FORMULARIO



    ''' <summary>
    ''' Rebuilds DEDU from scratch: it is zeroed first, then each concept whose trimmed type is
    ''' exactly "D" and whose Totaliza is True adds its Total. This type comparison is
    ''' case-sensitive, unlike the helpers below that uppercase the type. DEDU must be ready before
    ''' the net-pay methods run, because they read it.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Obj As CLS_CONCEPTO
        Try
            ' Zeroing first keeps repeated runs from adding the deductions again on top of the
            ' previous sum.
            mCONCEPTOS("DEDU").Total = 0
            For Each Obj In mCONCEPTOS
                If Obj.TipoConcepto.Trim = "D" And Obj.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += Obj.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits net pay (PERC minus DEDU) into one of TARJ, CHEQ or TOTA, chosen by the worker's
    ''' payment type after trimming and uppercasing. All three are zeroed first so a changed payment
    ''' type leaves no stale amount, and a type matching none of the three leaves all of them at 0.
    ''' Example: PERC 10000 and DEDU 2500 for a "cheque" worker give CHEQ 7500, TARJ 0 and TOTA 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim PerNetaTra As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = PerNetaTra
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = PerNetaTra
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = PerNetaTra
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does the same split as c_CHEQ_NOMINA_ELECTRONICA_, preceded by overdraft handling whenever
    ''' DEDU is non-zero. Net pay can be negative here and is written as it stands into the chosen
    ''' payment concept.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Secuencia As Integer
            With mCONCEPTOS
                Dim PerNetaTra As Double = .Item("PERC").Total - .Item("DEDU").Total
                'Crea Sobre giro cuando las deducciones superan a las percepciones 
                If .Item("DEDU").Total <> 0 Then
                    ' Called with the signed net amount whenever there are deductions, not only
                    ' when the net is negative.
                    Secuencia = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, PerNetaTra, mPERIODO.Clave.Trim)
                    ' SGIRO holds the overdraft as a positive amount: PERC 1000 and DEDU 1300 give
                    ' net -300 and SGIRO 300, and a non-negative net sets SGIRO to 0. When DEDU is
                    ' 0 this block is skipped and SGIRO keeps whatever it held.
                    If PerNetaTra < 0 Then
                        Dim Sobregiro As Double = PerNetaTra * (-1)
                        .Item("SGIRO").Total = Sobregiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = PerNetaTra
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = PerNetaTra
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = PerNetaTra
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque workers only, CHEQ1 is PERC less the sum of concepts 51, 59, 65 and REDO,
    ''' not less DEDU. Example: PERC 8000 with 51=500, 59=200, 65=300 and REDO=0 gives 7000. For any
    ''' other payment type CHEQ1 is not touched and keeps its previous value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Cash-only variant: TOTA gets PERC minus DEDU for "EFECTIVO" workers. For everyone else TOTA
    ''' is left as it was, not zeroed.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the Exento part of qualifying concepts into EXEN. The total is written only after the
    ''' loop, so an exception leaves EXEN unchanged.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Obj As CLS_CONCEPTO
        Dim EXEN As Double
        Try
            EXEN = 0
            For Each Obj In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (type "P" and non-zero Total) or key
                ' "49". Concept 49 therefore adds its Exento whatever its type or total.
                If Obj.TipoConcepto.Trim = "P" And Obj.Total <> 0 Or Obj.Clave.Trim = "49" Then
                    EXEN = EXEN + Obj.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = EXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the percentage FactorSubcidio: EXDED gets that share and EXNDE the rest, so
    ''' the two add back to EXEN. Example: EXEN 1200 with factor 53 gives EXDED 636 and EXNDE 564.
    ''' With factor 0 neither is written and both keep earlier values. EXEN must already be
    ''' computed.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim fdedu As Double = gPARAMS02.FactorSubcidio / 100
                    Dim EXDED As Double = .Item("EXEN").Total * fdedu
                    Dim EXNDE As Double = .Item("EXEN").Total - EXDED
                    .Item("EXDED").Total = EXDED
                    .Item("EXNDE").Total = EXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to GENERA_PERCEPCION_GRAVADA_ with the same arguments, and any exception it throws
    ''' is reported under this method's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds three accumulators: 2%SN and its base B2%N from concepts listed in Conceptos2pSn,
    ''' and BIETU from concepts listed in ConceptosIETU. All three are zeroed first so reruns do not
    ''' double-count.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Obj As CLS_CONCEPTO
        Dim Clave As String
        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each Obj In mCONCEPTOS
                Clave = Obj.Clave.Trim & ","
                ' Searches Conceptos2pSn for the key followed by a comma, so each listed entry
                ' needs a trailing comma, the last one included. Only non-zero, totalizing
                ' perception concepts count. The rate is applied as a plain multiplier with no
                ' division by 100: with a stored rate of 0.02, totals 5000 and 3000 give B2%N 8000
                ' and 2%SN 160.
                If InStr(gPARAMS02.Conceptos2pSn, Clave) And Obj.TipoConcepto.Trim = "P" And Obj.Total <> 0 And Obj.Totaliza = True Then
                    mCONCEPTOS("2%SN").Total += Obj.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += Obj.Total
                End If
                ' BIETU takes every concept whose key is a whole entry of ConceptosIETU, with no
                ' filter on type, total or Totaliza.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & Obj.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += Obj.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's incapacity and absence day counts into DINCAP and DAUS, then zeroes a
    ''' payment concept. Card or cheque workers get CHEQ zeroed, and every other payment type,
    ''' including unrecognized ones, gets TOTA zeroed.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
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
    ''' Acts only when concept 01A has some captured amount. It derives 01A, then 61 from half of
    ''' 01A, then 50 from 61, each time preferring a captured Cap1, Cap2 or Cap3, in that order,
    ''' over the derived value.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                Dim DIAS_MES As Integer = System.DateTime.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))
                Dim SUELDOS As Double = mCONCEPTOS("50").Total
                Dim _01As As Double

                If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or mCONCEPTOS("01A").Cap3 <> 0 Then
                    ' An 01A amount taken from Cap1 is converted with gPARAMS02.TipoCambio, while
                    ' Cap3 is taken as it stands. Example: Cap1 1000 at rate 17.5 gives 01A 17500
                    ' and _01As 8750. When only Cap2 is set, 01A's Total is not changed here and
                    ' _01As stays 0.
                    If mCONCEPTOS("01A").Cap1 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                        _01As = mCONCEPTOS("01A").Total / 2
                    ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                        _01As = mCONCEPTOS("01A").Total / 2
                    End If

                    If mCONCEPTOS("61").Cap1 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                    ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                    ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                    Else
                        ' With nothing captured for 61, it becomes half of 01A less 65A, for
                        ' example 8750 - 750 = 8000. Storing this in Cap1 and marking it captured
                        ' means a later run takes the first branch and reuses the amount as if it
                        ' had been entered. InsertIncidencia is called with the worker key.
                        mCONCEPTOS("61").Total = _01As - mCONCEPTOS("65A").Total
                        mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                        mCONCEPTOS("61").Capturado = True
                        mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' Concept 50 reads CHEQ's current Total, so its value depends on whether CHEQ
                    ' was computed earlier in the run. A Cap1 amount, entered or derived from 61,
                    ' has CHEQ subtracted, while Cap2 and Cap3 are taken as they stand. Example:
                    ' 61 = 8000 and CHEQ 3000 make 50 equal to 5000.
                    If mCONCEPTOS("50").Cap1 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                        mCONCEPTOS("50").Capturado = True
                        mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                    ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                    Else
                        mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                        mCONCEPTOS("50").Capturado = True
                        mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Obj As CLS_CONCEPTO
        Try
            For Each Obj In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, Obj.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Handles each perception concept (type "P", any case) whose Total is still exactly 0. A
    ''' captured concept takes its first non-zero Cap1, Cap2 or Cap3, or 0 if none is set. Exento is
    ''' then reset to 0, and Gravado is set to the Total only when ClaseCon is "NORMAL". Concepts
    ''' with a non-zero Total are skipped entirely, so their Exento and Gravado are not reset.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                ByVal Operacion As String)
        Dim Obj As CLS_CONCEPTO
        Try
            For Each Obj In mCONCEPTOS
                If Obj.TipoConcepto.Trim.ToUpper = "P" And Obj.Total = 0 Then
                    If Obj.Capturado = True Then
                        If Obj.Cap1 <> 0 Then
                            Obj.Total = Obj.Cap1
                        ElseIf Obj.Cap2 <> 0 Then
                            Obj.Total = Obj.Cap2
                        ElseIf Obj.Cap3 <> 0 Then
                            Obj.Total = Obj.Cap3
                        Else
                            Obj.Total = 0
                        End If
                    End If
                    Obj.Exento = 0
                    Obj.Gravado = IIf(Obj.ClaseCon = "NORMAL", Obj.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3 for rule
    ''' codes 80, 86 and 79, and any other code adds nothing. Example: Total 1000 with Exento 300
    ''' adds 700. It only accumulates, so the PGR totals must be zeroed before a series of calls or
    ''' they grow on each run.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80 : mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86 : mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79 : mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception : MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles each deduction concept (type "D", any case), whatever its current Total. A captured
    ''' concept's Total is overwritten by its first non-zero Cap1, Cap2 or Cap3, or 0 if none is
    ''' set. An uncaptured one is recalculated by fnCALCULaSALDoCONCEPTo only when AplicaSaldos is
    ''' True and the concept keeps a balance; otherwise its Total stays as it was. Exento and
    ''' Gravado are zeroed for every deduction.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                               ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim Obj As CLS_CONCEPTO
        Try
            For Each Obj In mCONCEPTOS
                If Obj.TipoConcepto.Trim.ToUpper = "D" Then
                    If Obj.Capturado = True Then
                        If Obj.Cap1 <> 0 Then
                            Obj.Total = Obj.Cap1
                        ElseIf Obj.Cap2 <> 0 Then
                            Obj.Total = Obj.Cap2
                        ElseIf Obj.Cap3 <> 0 Then
                            Obj.Total = Obj.Cap3
                        Else
                            Obj.Total = 0
                        End If
                    Else
                        If AplicaSaldos = True Then
                            If Obj.IsManejaSaldo = True Then fnCALCULaSALDoCONCEPTo(Obj, mSALDOS, Operacion)
                        End If
                    End If
                    Obj.Exento = 0
                    Obj.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso's day and month: this year's if it has
    ''' already passed, otherwise last year's. _dtDia receives the month and _dtMes the day, and the
    ''' text is built as day/month/year to match the parse format.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim DIAS As Integer
        Dim FechaIni As Date
        Dim strDate As String
        Dim _dtDia As Integer = FechaIngreso.Month
        Dim _dtMes As Integer = FechaIngreso.Day
        ' A 29 February date is moved to the 28th when the current year has no leap day, because
        ' parsing that day in such a year would throw.
        If (_dtDia = 2 And _dtMes = 29) AndAlso (Not Date.IsLeapYear(Date.Now.Year)) Then
            strDate = CStr(_dtMes - 1) & "/" & _dtDia & "/" & Date.Now.Year.ToString
        Else
            strDate = CStr(_dtMes) & "/" & _dtDia & "/" & Date.Now.Year.ToString
        End If
        ' The text is parsed as day/month/year whatever the current culture.
        FechaIni = Date.ParseExact(strDate, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff by day counts whole days, so only a date at least a full day before now counts
        ' as passed. An anniversary falling today gives 0, and the previous year's date is
        ' returned. A day and month later in the year than today give a negative difference and
        ' also fall back to the previous year.
        DIAS = DateDiff(DateInterval.Day, FechaIni, Date.Now)
        If DIAS > 0 Then
            Return FechaIni
        Else
            ' Applies the same leap-day fallback to the previous year.
            If (_dtDia = 2 And _dtMes = 29) AndAlso (Not Date.IsLeapYear(Date.Now.Year - 1)) Then
                strDate = CStr(_dtMes - 1) & "/" & _dtDia & "/" & CStr(Date.Now.Year - 1)
            Else
                strDate = CStr(_dtMes) & "/" & _dtDia & "/" & CStr(Date.Now.Year - 1)
            End If
            Return Date.ParseExact(strDate, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
