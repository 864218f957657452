' Holds payroll concept formulas for one worker and period. Each c_ function reads and writes the
' Total of concepts in the shared collection, looked up by key, and the order of calls matters:
' DEDU and PERC must be filled before the payment concepts CHEQ, TARJ and TOTA, EXEN before EXDED
' and EXNDE, and CHEQ before 01A derives concept 50. The protected helpers fill perception and
' deduction totals from captured values or balances, and route taxable amounts into PGR1 to PGR3.
' Every routine catches its own exceptions and shows them in a message box, so a failure partway
' leaves earlier totals already written and the caller carries on.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' DEDU is reset first because the loop accumulates into it, so a second run would otherwise
    ''' double it. Only deduction concepts flagged Totaliza are added, and the type must be exactly
    ''' "D" after trimming.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The net pay goes to exactly one payment concept, chosen by TipoPago after trimming and
    ''' ignoring case. For example, PERC 10000 and DEDU 2500 with TipoPago "tarjeta " put 7500 in
    ''' TARJ and 0 in CHEQ and TOTA. Any other pay type leaves all three at 0.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAPAGAR As Double
        Try
            With mCONCEPTOS
                ' PERC and DEDU are read as they stand, so they must already hold this period's
                ' sums.
                mAPAGAR = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mAPAGAR
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mAPAGAR
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mAPAGAR
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_ but also records an overdraft. With PERC 1000 and DEDU
    ''' 1500 the net is -500: CreaSobreGiro receives -500, SGIRO becomes 500, and the chosen payment
    ''' concept still receives -500.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAPAGAR As Double
        Dim mCONCEP As String
        Dim mAPLICA As String
        Dim mFMLA As String
        Dim intResult As Integer
        Try
            With mCONCEPTOS
                mAPAGAR = .Item("PERC").Total - .Item("DEDU").Total
                ' When DEDU is zero, CreaSobreGiro is not called and SGIRO keeps whatever value it
                ' already had.
                If .Item("DEDU").Total <> 0 Then
                    intResult = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mAPAGAR, mPERIODO.Clave.Trim)
                    If mAPAGAR < 0 Then
                        Dim mSGIRO As Double
                        mSGIRO = mAPAGAR * -1
                        .Item("SGIRO").Total = mSGIRO
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mAPAGAR
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mAPAGAR
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mAPAGAR
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to card or cheque pay and leaves CHEQ1 untouched otherwise. It subtracts only
    ''' the four listed concepts from PERC, not the full DEDU total.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' For cash pay, TOTA gets the full net. For other pay types TOTA is not touched here, so a
    ''' value written earlier stays.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' EXEN is overwritten rather than accumulated, so it is safe to run again.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mTOTAL As Double
        Try
            mTOTAL = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (perception with a nonzero total) or
                ' (key "49"). Concept 49 therefore adds its Exento whatever its type or total.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then
                    mTOTAL = mTOTAL + mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FactorSubcidio is a percentage that splits EXEN, so EXEN must be computed first. With factor
    ''' 30 and EXEN 1000, EXDED gets 300 and EXNDE gets 700. A factor of 0 leaves both concepts as
    ''' they were.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFACTOR As Double
        Dim mTOTAL, mTOTAL2, mTOTAL3 As Double
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    mFACTOR = (gPARAMS02.FactorSubcidio / 100)
                    mTOTAL = .Item("EXEN").Total * mFACTOR
                    mTOTAL2 = .Item("EXEN").Total - mTOTAL
                    .Item("EXDED").Total = mTOTAL
                    .Item("EXNDE").Total = mTOTAL2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' All the work happens in GENERA_PERCEPCION_GRAVADA_; this wrapper only reports its errors
    ''' under this formula's name.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 2%SN accumulates the payroll tax, B2%N accumulates the base it was taken on, and BIETU
    ''' accumulates a separate base. All three are zeroed first because the loop only adds to them.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEP As CLS_CONCEPTO
        Dim mFORMLUA As String
        Try
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each mCONCEP In mCONCEPTOS
                mFORMLUA = mCONCEP.Clave.Trim & ","
                ' The key and the list, its spaces dropped, are wrapped in commas, so only a whole
                ' key matches. The rate is multiplied directly, so 0.02 on 10000 adds 200.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mFORMLUA) And mCONCEP.TipoConcepto.Trim = "P" And mCONCEP.Total <> 0 And mCONCEP.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total = mCONCEPTOS.Item("2%SN").Total + ((mCONCEP.Total) * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total = mCONCEPTOS.Item("B2%N").Total + ((mCONCEP.Total))
                End If
                ' This test ignores type, Totaliza and zero totals, so BIETU adds every concept
                ' whose whole key is listed in ConceptosIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mFORMLUA) Then
                    mCONCEPTOS.Item("BIETU").Total = mCONCEPTOS.Item("BIETU").Total + ((mCONCEP.Total))
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into concepts and zeroes the payment amount.
    ''' Card and cheque pay clear CHEQ; every other pay type, including an unrecognised one, clears
    ''' TOTA.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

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
    ''' The three nested With blocks make the dot resolve to the innermost one, so every .Item here
    ''' is a concept from mCONCEPTOS. The body runs only when 01A has at least one captured value.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim UA As Integer
                        Dim Q1 As Double
                        Dim bConcepto, cConcepto, mConcepto As CLS_CONCEPTO
                        Dim mChequeMenosDiv As Double
                        Dim Asimilado As Double
                        Dim mChequeDia As Double
                        Dim DiasNoRelacionLaboral As Integer

                        UA = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Q1 = .Item("50").Total
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            ' Cap1 is a foreign amount converted at TipoCambio, while Cap3 is
                            ' taken as already converted. Cap1 500 at rate 20 gives 01A 10000 and
                            ' a half share of 5000. If only Cap2 is set, 01A is not changed and
                            ' the half share stays 0.
                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                mChequeDia = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                mChequeDia = .Item("01A").Total / 2
                            End If

                            ' A captured value for 61 always wins. Otherwise 61 is the half share
                            ' minus 65A, for example 5000 - 800 = 4200, and it is saved as Cap1
                            ' with an incidence for the worker. Later runs then reuse that saved
                            ' figure instead of recomputing it.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                .Item("61").Total = (mChequeDia) - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If


                            If .Item("50").Cap1 <> 0 Then
                                ' Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ
                                ' from it into Total, so CHEQ must already hold this period's amount.
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' With nothing captured, 61 is stored as Cap1 and 50 is 61
                                ' minus CHEQ, so the next pass takes the Cap1 branch.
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

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Handles only perceptions whose Total is still 0, so any amount set earlier, including its
    ''' Exento and Gravado, is left alone. Captured concepts take the first nonzero of Cap1, Cap2
    ''' and Cap3.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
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
                    ' Exento is cleared for every perception that gets here. Gravado equals the
                    ' whole total only when ClaseCon is exactly "NORMAL", with no trimming or case
                    ' change.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Routes the taxable part of one concept, Total minus Exento, by its Reglamento code. A
    ''' concept with Total 1000, Exento 300 and code 86 adds 700 to PGR2, while any other code adds
    ''' nothing. Because it adds with +=, each concept must be passed once per run after the PGR
    ''' totals have been reset.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the perception helper, this one processes every deduction whatever its current Total,
    ''' so a captured value always overwrites it. An uncaptured deduction is recomputed from
    ''' balances only when AplicaSaldos is set and the concept manages a balance; otherwise its
    ''' Total is kept as is.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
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
                    ElseIf AplicaSaldos Then
                        If mCONCEPTO.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions never carry exempt or taxable parts, so both are cleared every
                    ' run.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary strictly before now, at midnight. A 29 February hire
    ''' date becomes 28 February in a non-leap year. For a 10 March hire, a run on 1 May returns
    ''' this year's 10 March, and a run on 1 March returns last year's.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Diff As Integer
        Dim UA As Date
        Dim sFecha As String
        Dim mMES, mDIA, mAÑO As Integer
        mMES = FechaIngreso.Month
        mDIA = FechaIngreso.Day
        If mMES = 2 And mDIA = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year) Then
            sFecha = CStr(mDIA - 1) & "/" & CStr(mMES) & "/" & Date.Now.Year.ToString
        Else
            sFecha = CStr(mDIA) & "/" & CStr(mMES) & "/" & Date.Now.Year.ToString

        End If
        ' The d/m/yyyy string is parsed in that exact format, whatever the machine's culture.
        UA = Date.ParseExact(sFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff with DateInterval.Day counts whole days elapsed. On the anniversary day itself
        ' the result is 0, so the previous year's date is returned.
        Diff = DateDiff(DateInterval.Day, UA, Date.Now)
        If Diff > 0 Then
            Return UA
        Else
            ' The leap-year test is repeated for the previous year, because the year being built
            ' there can differ from the current one in whether it is a leap year.
            If mMES = 2 And mDIA = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year - 1) Then
                sFecha = CStr(mDIA - 1) & "/" & CStr(mMES) & "/" & (Date.Now.Year - 1).ToString
            Else
                sFecha = CStr(mDIA) & "/" & CStr(mMES) & "/" & (Date.Now.Year - 1).ToString
            End If
            UA = Date.ParseExact(sFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Return UA
        End If
    End Function
End Class
