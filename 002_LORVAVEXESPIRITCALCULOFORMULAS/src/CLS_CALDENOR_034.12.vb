' Computes payroll summary concepts by reading and overwriting entries of a concept collection
' keyed by short strings such as "PERC", "DEDU", "CHEQ" and "EXEN". It covers total deductions,
' splitting net pay among card, cheque and cash by the worker's payment type, exempt and
' deductible amounts, a payroll-percentage base, and a foreign-currency salary split. Several
' methods read totals that others write, so "DEDU" must be summed before the net-pay methods run,
' and "EXEN" before the deductible split. Each method catches its own exceptions and shows a
' message box, so a missing key stops that method partway and keeps any values it already wrote.
' The class also has helpers that apply captured amounts to perceptions and deductions, route
' taxable amounts by regulation number, and find the last hiring anniversary.
Option Strict Off
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO

#Region "DEDUCCIONES TOTALES"
    ''' <summary>
    ''' Zeros "DEDU" and then adds the Total of every concept whose trimmed type is "D" and whose
    ''' Totaliza flag is set. Because it resets first, a rerun does not double the sum. Example:
    ''' totalizing deductions of 100 and 50 plus a non-totalizing one of 30 give "DEDU" 150.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim XCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0
            For Each XCONCEPTO In mCONCEPTOS
                If XCONCEPTO.TipoConcepto.Trim = "D" And XCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += XCONCEPTO.Total
                End If
            Next
        Catch t As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & t.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Net pay is "PERC" minus "DEDU", so both must already hold this run's values. All three
    ''' payment buckets are zeroed, and only the one that matches the trimmed, upper-cased payment
    ''' type gets the net. An unrecognized type leaves all three at zero. Example: PERC 10000, DEDU
    ''' 2500 and type "cheque " give CHEQ 7500, with TARJ and TOTA at 0.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A negative net, where deductions exceed perceptions, goes into the payment
                ' bucket unchanged.
                Dim mTotalTotalizador As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTotalTotalizador
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTotalTotalizador
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTotalTotalizador
                End If
            End With
        Catch t As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & t.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling. When any deduction
    ''' exists, it passes the worker key, the period's current sequence, the net and the period key
    ''' to CLS_CONCEPTO.CreaSobreGiro. It then sets "SGIRO" to the size of a negative net. Example:
    ''' PERC 1000 and DEDU 1200 give a net of -200, so SGIRO is 200 and the chosen bucket still
    ''' receives -200.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTotalTotalizador As Double = .Item("PERC").Total - .Item("DEDU").Total
                Dim mRCOD As Integer
                ' With "DEDU" at zero, neither CreaSobreGiro nor the "SGIRO" assignment runs.
                ' "SGIRO" keeps whatever an earlier run stored in it.
                If .Item("DEDU").Total <> 0 Then
                    mRCOD = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mTotalTotalizador, mPERIODO.Clave.Trim)
                    If mTotalTotalizador < 0 Then
                        Dim mMontoSobregiro As Double = mTotalTotalizador * -1
                        .Item("SGIRO").Total = mMontoSobregiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTotalTotalizador
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTotalTotalizador
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTotalTotalizador
                End If
            End With
        Catch t As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & t.Message)
        End Try
    End Function
#Region "CHEQUES PARA MONEDA EXTRANJERA"
    ''' <summary>
    ''' For card or cheque payment only, "CHEQ1" is "PERC" minus the concepts "51", "59", "65" and
    ''' "REDO", not minus "DEDU". For cash workers "CHEQ1" is left unchanged. Example: PERC 10000
    ''' with 500, 300, 200 and 0 gives CHEQ1 9000.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch t As Exception
            MessageBox.Show("c_CHEQ1_ : " & t.Message)
        End Try
    End Function
#End Region

#Region "TOTAL EN EFECTIVO"
    ''' <summary>
    ''' Sets "TOTA" to the net only when the payment type is "EFECTIVO". Other types leave "TOTA" as
    ''' it was, unlike the split methods above, which zero it.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch t As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & t.Message)
        End Try
    End Function
#End Region

#Region "EXCENTOS"

    ''' <summary>
    ''' Sums the Exento field of qualifying concepts and assigns the sum to "EXEN" at the end, so no
    ''' reset is needed before a rerun.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim XCONCEPTO As CLS_CONCEPTO
            Dim mEXENTO As Double = 0
            For Each XCONCEPTO In mCONCEPTOS
                ' VB evaluates And before Or. This test therefore takes perceptions with a nonzero
                ' Total, plus concept "49" whatever its type or Total.
                If (XCONCEPTO.TipoConcepto.Trim) = "P" And XCONCEPTO.Total <> 0 Or XCONCEPTO.Clave.Trim = "49" Then
                    mEXENTO += XCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = mEXENTO
        Catch t As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & t.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits "EXEN" by FactorSubcidio, which is read as a percentage. "EXDED" gets that share and
    ''' "EXNDE" gets the rest. Example: EXEN 1000 and factor 30 give EXDED 300 and EXNDE 700. When
    ''' the factor is zero, both targets keep their earlier values.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mFACTOR_EXEN As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mEXDED As Double = .Item("EXEN").Total * mFACTOR_EXEN
                    Dim mEXNDE As Double = .Item("EXEN").Total - mEXDED
                    .Item("EXDED").Total = mEXDED
                    .Item("EXNDE").Total = mEXNDE
                End If
            End With
        Catch t As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & t.Message)
        End Try
    End Function
    ''' <summary>
    ''' Wraps the call so that an exception is reported under this method's name instead of escaping
    ''' to the caller.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch t As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & t.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Resets three accumulators and then scans every concept once. "2%SN" and its base "B2%N" take
    ''' totalizing perceptions with a nonzero Total that are listed in Conceptos2pSn. "BIETU" takes
    ''' every concept listed in ConceptosIETU. Spaces are removed from both parameter lists, so a
    ''' list like "1, 2" still matches.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim XCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            Dim mCONCEPTO As String
            For Each XCONCEPTO In mCONCEPTOS
                mCONCEPTO = XCONCEPTO.Clave.Trim & ","
                ' The list is wrapped in commas and the key searched as ",key,", so only a
                ' whole key in Conceptos2pSn matches, first and last included.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mCONCEPTO) And (XCONCEPTO.TipoConcepto.Trim = "P") And (XCONCEPTO.Total <> 0) And (XCONCEPTO.Totaliza) Then
                    ' The factor is used as stored, with no division by 100, unlike FactorSubcidio
                    ' in c_EXEN_DEDUCIBLE_. For example, a base of 5000 with a factor of 0.02 adds
                    ' 100.
                    mCONCEPTOS("2%SN").Total += XCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += XCONCEPTO.Total
                End If
                ' BIETU matches the whole key within the comma-separated list, with no type or
                ' Totaliza filter, so deductions listed there are added too.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & XCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += XCONCEPTO.Total
                End If
            Next
        Catch t As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & t.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into "DINCAP" and "DAUS". It zeros "CHEQ"
    ''' for card or cheque payment and "TOTA" for any other type, including unrecognized ones.
    ''' "TARJ" is not touched.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch t As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & t.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does nothing unless "01A" has a nonzero capture. It sets "01A" from the first nonzero of
    ''' Cap1, Cap2 or Cap3 and takes half of it as the monthly amount. "61" and "50" are then
    ''' derived in that order, so "65A" and "CHEQ" must already be computed.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim mDses As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    With mCONCEPTOS
                        Dim mSueldoQuinc As Double = .Item("50").Total
                        Dim mDesAusentismo As Double
                        Dim mSueldoMensual As Double
                        ' A capture in any of Cap1, Cap2 or Cap3 sets 01A and mSueldoMensual
                        ' below.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            If .Item("01A").Cap1 <> 0 Then
                                ' Cap1 is multiplied by the exchange rate; Cap2 and Cap3 are
                                ' taken as is. Example: Cap1 1000 at rate 20 gives 01A 20000 and
                                ' mSueldoMensual 10000.
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            ElseIf .Item("01A").Cap2 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                            End If
                            ' Half of "01A": in the example, 20000 gives 10000.
                            mSueldoMensual = .Item("01A").Total / 2
                            ' "61" keeps its own capture when one exists. Otherwise it defaults to
                            ' the monthly half minus "65A". Example: 10000 minus 1500 gives 8500.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' The default is written back into Cap1 and flagged as captured,
                                ' with an incidence recorded for the worker. A later run then
                                ' takes the Cap1 branch and does not recompute the default.
                                .Item("61").Total = mSueldoMensual - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            ' Cap1 holds the amount before CHEQ (the default below stores 61
                            ' there) and the total is Cap1 minus the current CHEQ, so a rerun
                            ' subtracts CHEQ once.
                            If .Item("50").Cap1 <> 0 Then
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ' Only a Cap1 value, or the default, has "CHEQ" subtracted. Cap2 and
                            ' Cap3 amounts become the Total unchanged.
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' Continuing the example, Cap1 becomes 8500, and with CHEQ 3000,
                                ' "50" becomes 5500.
                                .Item("50").Cap1 = .Item("61").Total
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End With
                End With
            End With
        Catch t As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & t.Message)
        End Try
    End Function
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim XCONCEPTO As CLS_CONCEPTO
            For Each XCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, XCONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch t As Exception
            MessageBox.Show("c_IETU() : " & t.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills in perceptions (type "P", compared after trimming and upper-casing) whose Total is
    ''' still zero. Concepts already holding an amount keep it. A captured concept takes the first
    ''' nonzero of Cap1, Cap2 or Cap3.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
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
                    ' Every zero-total perception gets Exento reset, and its Gravado recomputed,
                    ' whether or not it was captured.
                    mCONCEPTO.Exento = 0
                    ' Only class "NORMAL" counts the whole Total as taxable. Any other class has
                    ' Gravado 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch t As Exception
            MessageBox.Show("fnAplicaPercepciones : " & t.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one concept's taxable part, Total minus Exento, to "PGR1", "PGR2" or "PGR3" for
    ''' regulation 80, 86 or 79. Any other regulation adds nothing. The buckets accumulate across
    ''' calls and are not reset here. Example: Total 1200 and Exento 200 add 1000.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80 : mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 : mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 : mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch t As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & t.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Processes every deduction whatever its current Total, unlike fnAplicaPercepciones. A
    ''' captured deduction takes the first nonzero capture. An uncaptured one is handed to
    ''' fnCALCULaSALDoCONCEPTo only when AplicaSaldos is set and the concept carries a balance.
    ''' Otherwise its Total stays as it was.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' A captured deduction whose three captures are all zero is forced to 0,
                    ' replacing any amount it had.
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
                    ' Deductions never keep exempt or taxable amounts; both are cleared on every
                    ' pass.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch t As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & t.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if it has already passed, otherwise last
    ''' year's. The anniversary is built as day/month/year text and parsed back.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mDias As Integer
        Dim mFechaAniversario As Date
        Dim mFechaEvaluar As String

        Dim mIngresoMonth As Integer = FechaIngreso.Month
        Dim mIngresoDay As Integer = FechaIngreso.Day
        ' A February 29 hire date becomes February 28 in a non-leap year, because parsing day 29
        ' of February would throw there.
        If mIngresoMonth = 2 And mIngresoDay = 29 Then
            If Not DateTime.IsLeapYear(Date.Now.Year) Then
                mFechaEvaluar = mIngresoDay - 1 & "/" & mIngresoMonth & "/" & Date.Now.Year.ToString
            Else
                mFechaEvaluar = mIngresoDay & "/" & mIngresoMonth & "/" & Date.Now.Year.ToString
            End If
        Else
            mFechaEvaluar = mIngresoDay & "/" & mIngresoMonth & "/" & Date.Now.Year.ToString
        End If
        ' The text is day/month/year and is parsed with that exact pattern, whatever the
        ' current culture.
        mFechaAniversario = DateTime.ParseExact(mFechaEvaluar, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' Now includes the time of day and the anniversary is at midnight. An anniversary falling
        ' today therefore yields zero days and returns last year's date, and a future one yields a
        ' negative count.
        mDias = DateDiff(DateInterval.Day, mFechaAniversario, DateTime.Now)
        If mDias > 0 Then
            Return mFechaAniversario
        Else
            ' The previous year's leap status is checked separately, since it can differ from the
            ' current year's.
            If mIngresoMonth = 2 And mIngresoDay = 29 Then
                If Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                    mFechaEvaluar = mIngresoDay - 1 & "/" & mIngresoMonth & "/" & (Date.Now.Year - 1)
                Else
                    mFechaEvaluar = mIngresoDay & "/" & mIngresoMonth & "/" & (Date.Now.Year - 1)
                End If
            Else
                mFechaEvaluar = mIngresoDay & "/" & mIngresoMonth & "/" & (Date.Now.Year - 1)
            End If
            mFechaAniversario = DateTime.ParseExact(mFechaEvaluar, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Return mFechaAniversario
        End If
    End Function

End Class
