' Computes payroll concept totals for one worker. Each c_ function reads totals of keyed concepts
' in mCONCEPTOS, such as PERC, DEDU, EXEN or CHEQ, and writes results into other keyed concepts in
' that same collection, so the collection is the shared state. Several routines read what another
' one writes: c_EXEN_DEDUCIBLE_ splits the EXEN total that c_EXEN_EXENTOS_NOMINA_ stores, and
' c_01A_DIVISAS_EXTRANJERAS_ subtracts the current CHEQ, so their call order matters. Settings
' come from gPARAMS02. Errors are caught and shown in a message box instead of being thrown, so
' any assignment made before a failing key lookup stays in the collection.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Partial Public Class CLS_REEF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Only a TARJETA or CHEQUE payment type, compared after trim and uppercase, gets CHEQ set to
    ''' PERC minus DEDU, for example 10000 - 2500 = 7500. For any other payment type CHEQ keeps
    ''' whatever value it already had.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' A Nothing TipoPago makes Trim throw, and the Catch below turns that into a message.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the CHEQ net, but subtracts only concepts 51, 59, 65 and REDO instead of DEDU.
    ''' For example, PERC 10000 minus (1000 + 200 + 300 + 0) gives CHEQ1 8500.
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
    ''' Counterpart of the CHEQ net for EFECTIVO payment: TOTA = PERC - DEDU. Other payment types
    ''' leave TOTA unchanged.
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
    ''' Zeroing CHEQ, TOTA and TARJ first ensures that only the bucket matching the payment type
    ''' holds the net. An unrecognised or empty payment type leaves all three at zero. With PERC
    ''' 9000 and DEDU 1500, a TARJETA worker gets TARJ 7500 while CHEQ and TOTA are 0.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTrabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPeriodoActual As CLS_PERIODO = mPERIODO
                Dim mTotal As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums Exento over perception concepts with a nonzero Total. Concept 49 is always added,
    ''' whatever its type or total. The sum overwrites EXEN instead of adding to it.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTotalExcento As Double = 0
            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                ' The "P" comparison here is case-sensitive and untrimmed of case, unlike the
                ' ToUpper test in fnAplicaPercepciones.
                If (mConcepto.TipoConcepto.Trim = "P" And mConcepto.Total <> 0) Or mConcepto.Clave.Trim = "49" Then
                    mTotalExcento = mTotalExcento + mConcepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = mTotalExcento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mColConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' With a zero factor the function returns before writing, so EXDED and EXNDE keep
            ' their earlier values.
            If gPARAMS02.FactorSubcidio = 0 Then Exit Function
            Dim mEXDED As Double
            Dim mEXNDE As Double
            ' The factor is stored as a percentage. For example, 25 becomes 0.25, and an EXEN of
            ' 1000 then splits into EXDED 250 and EXNDE 750. The two parts always add back up to
            ' EXEN.
            Dim mFactor As Double = gPARAMS02.FactorSubcidio / 100
            mEXDED = (mColConceptos.Item("EXEN").Total) * mFactor
            mEXNDE = mColConceptos.Item("EXEN").Total - mEXDED
            mColConceptos.Item("EXDED").Total = mEXDED
            mColConceptos.Item("EXNDE").Total = mEXNDE
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Groups each concept's Gravado by its Reglamento into PGR1, PGR2 or PGR3, overwriting all
    ''' three buckets. A concept with any other Reglamento value is counted nowhere.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPGR1 As Double = 0
            Dim mPGR2 As Double = 0
            Dim mPGR3 As Double = 0
            Dim mConcepto As CLS_CONCEPTO

            For Each mConcepto In mCONCEPTOS
                Select Case mConcepto.Reglamento
                    Case clsReglamentoImpuestos.Impuesto
                        mPGR1 = mPGR1 + mConcepto.Gravado
                    Case clsReglamentoImpuestos.granSeguro
                        mPGR2 = mPGR2 + mConcepto.Gravado
                    Case clsReglamentoImpuestos.sinImpuestos
                        mPGR3 = mPGR3 + mConcepto.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = mPGR1
            mCONCEPTOS.Item("PGR2").Total = mPGR2
            mCONCEPTOS.Item("PGR3").Total = mPGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mSe_aplica As String
            Dim mConcepto As CLS_CONCEPTO
            ' Reset first because the loop below only adds to 2%SN.
            mCONCEPTOS.Item("2%SN").Total = 0


            For Each mConcepto In mCONCEPTOS
                ' The key wrapped in commas is searched for inside the comma-separated list, also
                ' wrapped in commas. A nonzero InStr position counts as a match.
                mSe_aplica = "," & mConcepto.Clave.Trim & ","
                ' For example, a list "01, 05" becomes ",01,05,". Key "01" then matches as ",01,",
                ' while key "1" does not. With Option Strict Off, And between the Integer position
                ' and the Booleans is bitwise. True is -1 (all bits set), so the result stays
                ' nonzero only when every condition holds.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", mSe_aplica) And mConcepto.TipoConcepto.Trim = "P" _
                                                              And mConcepto.Total <> 0 _
                                                              And mConcepto.Totaliza Then
                    With mCONCEPTOS.Item("2%SN")
                        ' The rate is used directly as a multiplier on each qualifying perception
                        ' Total.
                        .Total = .Total + mConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into concepts and zeroes the
    ''' net pay. CHEQ is zeroed for TARJETA or CHEQUE. TOTA is zeroed for any other type, including
    ''' an empty one. TARJ is not touched.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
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

    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDiasDelMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim mMitadDeImporte As Double
            Dim mDLLS As Double
            With mCONCEPTOS

                mDLLS = .Item("50").Total

                ' Runs only when 01A has some capture. Cap1 is converted with TipoCambio, for
                ' example 100 * 20 = 2000, giving a half of 1000. Cap3 is taken as it is. When
                ' only Cap2 is set, 01A.Total is not recomputed and the half stays 0.
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        mMitadDeImporte = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        mMitadDeImporte = .Item("01A").Total / 2
                    End If

                    ' 61 takes the first nonzero capture. Otherwise it is the half of 01A less
                    ' 65A, for example 1000 - 150 = 850. Storing that value in Cap1 and marking it
                    ' captured makes a later call on the same collection take the Cap1 branch and
                    ' keep 850.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = mMitadDeImporte - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                    If .Item("50").Cap1 <> 0 Then
                        ' Cap1 keeps the amount before CHEQ, and each run subtracts the current
                        ' CHEQ from it into Total.
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ' Cap2 and Cap3 are used as they are, without subtracting CHEQ.
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' Without a capture, 50 is 61 less CHEQ; 61 is stored as its Cap1, a
                        ' captured incidence like 61.
                        .Item("50").Cap1 = .Item("61").Total
                        ' For example, with 61 at 850 and CHEQ at 300, 50 becomes 550. CHEQ
                        ' therefore has to be computed before this runs.
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mConcepto.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills only perceptions (type P, any case) whose Total is still zero, so perceptions already
    ''' calculated are skipped entirely. A captured one takes the first nonzero of Cap1, Cap2 and
    ''' Cap3. Every filled perception gets Exento reset to 0. Gravado equals Total only when
    ''' ClaseCon is exactly "NORMAL".
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mConcepto As CLS_CONCEPTO

            For Each mConcepto In mCONCEPTOS
                '---Procedo
                If mConcepto.TipoConcepto.Trim.ToUpper = "P" And mConcepto.Total = 0 Then
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                    mConcepto.Exento = 0
                    mConcepto.Gravado = IIf(mConcepto.ClaseCon = "NORMAL", mConcepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the perception pass, this runs on every deduction whatever its current Total, so a
    ''' captured value overwrites an earlier one. An uncaptured deduction is handed to
    ''' fnCALCULaSALDoCONCEPTo only when AplicaSaldos is set and the concept manages a balance.
    ''' Every deduction ends with Exento and Gravado at 0.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                          ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try

            Dim mConcepto As CLS_CONCEPTO

            For Each mConcepto In mCONCEPTOS
                '---Procedo
                If mConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mConcepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mConcepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    mConcepto.Exento = 0
                    mConcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the concept's Total minus Exento onto the bucket matching its Reglamento, for example
    ''' 1000 - 200 adds 800 to PGR1. The buckets are never reset here, so passing the same concept
    ''' twice counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case clsReglamentoImpuestos.Impuesto
                    With mCONCEPTOS.Item("PGR1")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case clsReglamentoImpuestos.granSeguro
                    With mCONCEPTOS.Item("PGR2")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case clsReglamentoImpuestos.sinImpuestos
                    With mCONCEPTOS.Item("PGR3")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

#Region "Funciones auxiliares"

    ''' <summary>
    ''' Builds this year's anniversary of the hire date. If the day count from it to now is
    ''' positive, it is returned. Otherwise the same day and month in the previous year is built.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim vMes As Integer = FechaIngreso.Month
        Dim vDia As Integer = FechaIngreso.Day
        ' A Feb 29 hire date is moved to Feb 28 when the current year is not a leap year, since
        ' Feb 29 would not parse.
        Dim vModifica29de2 As Integer = If((vMes = 2 And vDia = 29) _
                                            AndAlso (Not System.DateTime.IsLeapYear(Now.Year)), 1, 0)
        Dim vTemp As String

        If vModifica29de2 Then
            vTemp = CStr(vDia - 1) & "/" & CStr(vMes) & "/" & Now.Year.ToString
        Else
            vTemp = CStr(vDia) & "/" & CStr(vMes) & "/" & Now.Year.ToString
        End If
        ' The string is day/month/year and Convert.ToDateTime parses it with the current culture,
        ' so the result depends on a day-first date format.
        Dim _FechaTres As Date = Convert.ToDateTime(vTemp)

        Dim vDias As Integer = DateDiff(DateInterval.Day, _FechaTres, Date.Now)
        If vDias > 0 Then
            Return _FechaTres
        End If


        ' The Feb 29 check is redone for the previous year, which may differ in leap status from
        ' the current one.
        If vMes = 2 And vDia = 29 Then
            If System.DateTime.IsLeapYear(Now.Year - 1) Then
                vModifica29de2 = 0
            Else
                vModifica29de2 = 1
            End If
        End If


        If vModifica29de2 Then
            vTemp = CStr(vDia - 1) & "/" & CStr(vMes) & "/" & (Now.Year - 1)
        Else
            vTemp = CStr(vDia) & "/" & CStr(vMes) & "/" & (Now.Year - 1)
        End If

        Return Convert.ToDateTime(vTemp)

    End Function

#End Region

End Class
