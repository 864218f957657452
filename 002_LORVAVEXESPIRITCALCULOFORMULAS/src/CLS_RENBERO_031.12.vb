' Computes payroll formula concepts for one worker and period by reading and writing Total, Cap1
' to Cap3 and other fields of entries in a concept collection keyed by codes such as "PERC",
' "DEDU" and "CHEQ". Each public formula takes the worker, the period and the collection and
' updates entries in place. Any exception is shown in a message box instead of being rethrown, so
' writes made before the failure stay. Several formulas read totals that others set (EXEN before
' EXDED and EXNDE, CHEQ before concept 50), so the caller's order of evaluation matters. Protected
' helpers settle captured values for perception ("P") and deduction ("D") concepts, and a date
' helper finds the most recent hiring anniversary.
Imports LORVAVEX.ESPIRIT
Imports System.Data.SqlClient
Partial Public Class CLS_RENBERO_031 : Implements I_FORMULARIO

    ''' <summary>
    ''' Puts the net pay (PERC minus DEDU) into one of TARJ, CHEQ or TOTA, chosen by the worker's
    ''' payment type after trimming and upper-casing it. All three are zeroed first, so a payment
    ''' type that changed between runs leaves no old amount behind. An unrecognised type leaves all
    ''' three at zero. Example: PERC 10000, DEDU 2500 and type " cheque" give CHEQ 7500, TARJ 0 and
    ''' TOTA 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim TOTAL As Double
            With mCONCEPTOS
                TOTAL = .Item("PERC").Total - .Item("DEDU").Total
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
        Catch EX As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like the previous formula, but first records an overdraft when deductions are
    ''' non-zero. CreaSobreGiro receives the worker key, the current sequence, the net total and the
    ''' period key. When DEDU is zero, no overdraft is created and SGIRO is not touched.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim TOTAL As Double
                        Dim ID As Integer
                        TOTAL = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            ' Inside the innermost With block, .SecuenciaActual is read from
                            ' mPERIODO.
                            ID = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, TOTAL, mPERIODO.Clave.Trim())
                            ' SGIRO holds the shortfall as a positive amount. Example: PERC 3000
                            ' and DEDU 3500 give TOTAL -500, so SGIRO becomes 500. The negative
                            ' net of -500 is still written to the payment concept below.
                            If TOTAL < 0 Then
                                Dim TEMP As Double = TOTAL * -1
                                mCONCEPTOS.Item("SGIRO").Total = TEMP
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If
                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = TOTAL
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = TOTAL
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = TOTAL
                        End If
                    End With
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for card or cheque payers: CHEQ1 is perceptions minus concepts 51, 59, 65 and REDO, not
    ''' minus all deductions. For cash payers CHEQ1 is not reset and keeps any earlier value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch EX As Exception
            MessageBox.Show("c_CHEQ1_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' For cash payers TOTA becomes PERC minus DEDU. For every other payment type TOTA keeps
    ''' whatever value it already had.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch EX As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overwrites EXEN with the sum of Exento over perception concepts whose total is non-zero.
    ''' Concept 49 is added whatever its type or total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim TOTAL As Double = 0
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    TOTAL = TOTAL + mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = TOTAL
        Catch EX As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part, EXDED = EXEN × FactorSubcidio / 100, and the rest,
    ''' EXNDE. EXEN must be computed first. Example: EXEN 1200 with factor 25 gives EXDED 300 and
    ''' EXNDE 900. When the factor is zero, both concepts keep their previous values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Factor As Double
                    Dim Deducible As Double
                    Dim NoDeducible As Double
                    Factor = gPARAMS02.FactorSubcidio / 100
                    Deducible = .Item("EXEN").Total * Factor
                    NoDeducible = .Item("EXEN").Total - Deducible
                    .Item("EXDED").Total = Deducible
                    .Item("EXNDE").Total = NoDeducible
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & EX.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' All the work is done by GENERA_PERCEPCION_GRAVADA_ with the same arguments. This
            ' wrapper only adds an error message that names this formula.
            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch EX As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & EX.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim Clave As String
            ' These three accumulators are reset so that each run sums them again from scratch,
            ' not on top of a previous run.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' The key is searched with a comma appended, so every entry in Conceptos2pSn, the
                ' last one included, must be followed by a comma to be found.
                Clave = mCONCEPTO.Clave.Trim & ","
                'ESTO ES PARA CALCULAR EL 2% SOBRE NOMINA
                If InStr(gPARAMS02.Conceptos2pSn, Clave) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' The factor multiplies the total directly, so _2PorcientoSobreNomina is a
                    ' fraction, not a percent (unlike FactorSubcidio, which is divided by 100).
                    ' Example: a listed perception of 5000 with factor 0.02 adds 100 to 2%SN and
                    ' 5000 to the base B2%N.
                    mCONCEPTOS.Item("2%SN").Total = mCONCEPTOS.Item("2%SN").Total + (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total = mCONCEPTOS.Item("B2%N").Total + mCONCEPTO.Total
                End If
                ' The key must match a whole comma-separated entry in the ConceptosIETU text,
                ' blanks dropped. BIETU adds concepts of any type, including those with a zero total.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim() & ",") Then
                    mCONCEPTOS("BIETU").Total = mCONCEPTOS("BIETU").Total + mCONCEPTO.Total
                End If

            Next
        Catch EX As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the incapacity and absence day counts into DINCAP and DAUS, then zeroes the payment
    ''' amount. CHEQ is zeroed for card or cheque payers. TOTA is zeroed for every other type,
    ''' unrecognised ones included. TARJ is left as it is.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0.0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0.0
            End If
        Catch EX As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Foreign-currency pay is computed only when concept 01A has at least one non-zero capture. If
    ''' only Cap2 is set, 01A's total is not changed and MITAD stays 0.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mcONCEPTOs
                        Dim DiasDelMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim CHEQUE As Double = .Item("50").Total
                        Dim MITAD As Double
                        If .item("01A").Cap1 <> 0 Or .item("01A").Cap2 <> 0 Or .item("01A").Cap3 <> 0 Then
                            If .item("01A").Cap1 <> 0 Then
                                ' Cap1 is converted with TipoCambio, while Cap3 is taken as
                                ' already converted. Example: Cap1 500 at a rate of 20 gives 01A =
                                ' 10000 and MITAD = 5000.
                                .item("01A").Total = .item("01A").Cap1 * gPARAMS02.TipoCambio
                                MITAD = .item("01A").Total / 2
                            ElseIf .item("01A").Cap3 <> 0 Then
                                .item("01A").Total = .item("01A").Cap3
                                MITAD = .item("01A").Total / 2
                            End If

                            ' Concept 61 takes its first non-zero captured value. With no capture
                            ' it becomes half of 01A minus 65A, and that result is stored in Cap1
                            ' with Capturado set. A later run then takes the Cap1 branch and keeps
                            ' the value. Example: MITAD 5000 and 65A 800 give 61 = 4200.
                            If .item("61").Cap1 <> 0 Then
                                .item("61").Total = .item("61").Cap1
                            ElseIf .item("61").Cap2 <> 0 Then
                                .item("61").Total = .item("61").Cap2
                            ElseIf .item("61").Cap3 <> 0 Then
                                .item("61").Total = .item("61").Cap3
                            Else
                                .item("61").Total = MITAD - .item("65A").Total
                                .item("61").Cap1 = .item("61").Total
                                .item("61").Capturado = True
                                .item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                            If .item("50").Cap1 <> 0 Then
                                ' Cap1 keeps the amount before CHEQ is taken off, so running this
                                ' formula again gives the same result. CHEQ must already
                                ' hold its value for this period.
                                .item("50").Total = .item("50").Cap1 - .item("CHEQ").Total
                                .item("50").Capturado = True
                                .item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ' Cap2 and Cap3 are used as they are, with no CHEQ subtracted and no
                            ' incidence inserted.
                            ElseIf .item("50").Cap2 <> 0 Then
                                .item("50").Total = .item("50").Cap2
                            ElseIf .item("50").Cap3 <> 0 Then
                                .item("50").Total = .item("50").Cap3
                            Else
                                ' With no capture, concept 50 is seeded from 61 before CHEQ is
                                ' taken off, and then marked captured. Example: 61 = 4200 and CHEQ
                                ' 1000 give Cap1 4200 and Total 3200.
                                .item("50").Cap1 = .item("61").Total
                                .item("50").Total = .item("50").Cap1 - .item("CHEQ").Total
                                .item("50").Capturado = True
                                .item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End With
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & EX.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim()) Then
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("c_IETU() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only perceptions whose total is still zero are changed: a captured one takes its first
    ''' non-zero Cap, or 0. Exento is then cleared, and Gravado equals Total only when ClaseCon is
    ''' exactly "NORMAL" (not trimmed). Perceptions that already have a total keep Total, Exento and
    ''' Gravado untouched.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal Operacion As String)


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
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("fnAplicaPercepciones : " & EX.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to PGR1, PGR2 or PGR3, chosen by
    ''' its Reglamento. Any other Reglamento value adds nothing. Because it accumulates with +=, the
    ''' caller must reset these totals before summing and call this once per concept.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case Is = edFORMULAS.edGRAVADA
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Is = edFORMULAS.edEXENTA
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Is = edFORMULAS.edDEDUCIBLE
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch EX As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & EX.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike perceptions, every deduction is processed whatever its current total. A captured
    ''' deduction takes its first non-zero Cap. An uncaptured one that manages a balance is computed
    ''' by fnCALCULaSALDoCONCEPTo from mSALDOS, but only when AplicaSaldos is true. Exento and
    ''' Gravado are cleared in every case.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, _
                                             ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    'SI EL CONCEPTO ES CAPTURADO Y TIENE UN RESULTADO PONE ESE VALOR COMO TOTAL
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            ' A captured deduction whose three captures are all zero is forced to
                            ' 0, replacing any total it held before.
                            mCONCEPTO.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If mCONCEPTO.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & EX.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns this year's anniversary of the hiring date if it has already passed, otherwise last
    ''' year's.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim MesIngreso As Integer = FechaIngreso.Month
        Dim CadenaFecha As String
        Dim DiaIngreso As Integer = FechaIngreso.Day

        ' A 29 February hiring date cannot be built in a non-leap year, so day 28 is used.
        ' Example: hired on 29 February in a non-leap current year gives 28 February of this year.
        If MesIngreso = 2 And DiaIngreso = 29 Then
            If Not DateTime.IsLeapYear(Date.Now.Year) Then
                CadenaFecha = (DiaIngreso - 1) & "/" & MesIngreso & "/" & Date.Now.Year.ToString
            Else
                CadenaFecha = DiaIngreso & "/" & MesIngreso & "/" & Date.Now.Year.ToString
            End If
        Else
            CadenaFecha = DiaIngreso & "/" & MesIngreso & "/" & Date.Now.Year.ToString
        End If

        ' The day/month/year string is read with an explicit format, whatever the current culture.
        Dim FechaReferencia As Date = DateTime.ParseExact(CadenaFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim Dias As Integer

        ' DateDiff counts day boundaries from the reference date at midnight to now. On the
        ' anniversary day itself Dias is 0, so the previous year's date is returned.
        Dias = DateDiff(DateInterval.Day, FechaReferencia, Date.Now)


        If Dias > 0 Then
            Return FechaReferencia
        Else
            ' The same leap-year substitution is applied to the previous year. Example: hired on
            ' 15 March and today is 10 March, so this year's date is still ahead, Dias is
            ' negative, and 15 March of last year is returned.
            If MesIngreso = 2 And DiaIngreso = 29 Then
                If Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                    CadenaFecha = (DiaIngreso - 1) & "/" & MesIngreso & "/" & (Date.Now.Year - 1)
                Else
                    CadenaFecha = DiaIngreso & "/" & MesIngreso & "/" & (Date.Now.Year - 1)
                End If
            Else
                CadenaFecha = DiaIngreso & "/" & MesIngreso & "/" & (Date.Now.Year - 1)
            End If

            Return DateTime.ParseExact(CadenaFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function


End Class
