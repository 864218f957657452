' Computes payroll concept totals for one worker and period by reading and writing entries of the
' concept collection by key. The c_ methods read totals that others write, so call order matters:
' EXEN must be filled by c_EXEN_EXENTOS_NOMINA_ before c_EXEN_DEDUCIBLE_ splits it, and CHEQ must
' be set before c_01A_DIVISAS_EXTRANJERAS_ subtracts it from concept 50. The protected helpers
' fill perception and deduction totals from captured values and add taxable amounts into PGR1,
' PGR2 or PGR3 by regulation code. Every method except fnUltimoAniversario catches its exception
' and shows it in a message box, so a missing key ends that method and the caller goes on.
' fnUltimoAniversario finds the most recent anniversary of a start date.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CLS_FUNCIONES
Imports MINETRA.CORE.MinetraCore

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

    '01 CHEQUE 1 = P_N_N - (51;59;65;REDO)
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The pay type is trimmed and upper-cased before the test, so lower-case or padded
            ' values still match. For any other pay type CHEQ1 keeps whatever value it already
            ' had.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Only keys 51, 59, 65 and REDO are subtracted, not DEDU. For example, PERC
                    ' 10000 with 51=1500, 59=200, 65=300 and REDO=0.5 gives CHEQ1 = 10000 - 2000.5
                    ' = 7999.5.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function


    '...............................................................
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only cash payers get TOTA here; card and cheque payers get CHEQ1 instead. For
            ' example, PERC 8000 and DEDU 1200 give TOTA 6800.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total   '--------------20091113
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function


    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim nEXE1 As Double = 0.0 '20100824
            For Each mCONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    ' And binds tighter than Or, so this reads as (type P with nonzero total) or
                    ' key 49. Key 49 adds its Exento whatever its type or total.
                    If .TipoConcepto.Trim = "P" And .Total <> 0 Or .Clave.Trim = "49" Then
                        nEXE1 = (nEXE1 + .Exento)
                    End If
                End With
            Next
            ' EXEN is overwritten rather than added to, so repeated calls give the same value.
            mCONCEPTOS.Item("EXEN").Total = nEXE1
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTOTA As Double
            Dim mNETO As Double

            With mCONCEPTOS
                ' When the factor is zero, EXDED and EXNDE are not touched and keep any earlier
                ' values.
                If (gPARAMS02.FactorSubcidio <> 0) Then
                    ' The factor is a percentage. For example, EXEN 1000 with factor 30 gives
                    ' EXDED 300 and EXNDE 700, and the two always add back up to EXEN.
                    Dim nFSUB As Double = (gPARAMS02.FactorSubcidio / 100)
                    mTOTA = (.Item("EXEN").Total * nFSUB)
                    mNETO = (.Item("EXEN").Total - mTOTA)
                    .Item("EXDED").Total = mTOTA
                    .Item("EXNDE").Total = mNETO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function


    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All of the work is delegated. An error raised inside it is reported under this
            ' method's name.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function


    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim nClaveConcepto As String

            ' The three accumulators are reset first because the loop adds to them with +=.
            ' Without the reset, a second call would double the totals.
            mCONCEPTOS.Item("2%SN").Total = 0.0
            mCONCEPTOS.Item("B2%N").Total = 0.0 '------20101129 antes 20100521
            mCONCEPTOS.Item("BIETU").Total = 0.0

            For Each mCONCEPTO In mCONCEPTOS
                nClaveConcepto = (mCONCEPTO.Clave.Trim & ",")
                ' InStr returns a position, and And with the Boolean tests turns any nonzero
                ' position into true. The key and the list are both bounded by commas, so only
                ' a whole listed key matches, the last one included.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & nClaveConcepto) _
                        And (mCONCEPTO.TipoConcepto.Trim = "P") _
                        And (mCONCEPTO.Total <> 0) _
                                And mCONCEPTO.Totaliza Then
                    ' B2%N collects the base and 2%SN collects the base times the rate parameter.
                    ' For example, matching totals of 5000 and 3000 with a rate of 0.02 give B2%N
                    ' 8000 and 2%SN 160.
                    mCONCEPTOS.Item("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total
                End If

                ' The IETU base uses the same whole-key match but has no type, zero-total or
                ' Totaliza filter, so every listed concept adds its Total.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & nClaveConcepto) <> 0 Then
                    mCONCEPTOS.Item("BIETU").Total += (mCONCEPTO.Total)
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The day counts are copied into concept totals so that later formulas can read
                ' them as concepts.
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Card and cheque payers get CHEQ cleared. Every other pay type, cash included,
                ' gets TOTA cleared.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0  '....................20090417
                Else
                    .Item("TOTA").Total = 0  '....................20090417
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    '|*****************************************************
    '| funciones para cristal form b2b
    '|*****************************************************


    '....................20130530

    '20100810 
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim nTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim nPERI As CLS_PERIODO = mPERIODO
            Dim nCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim nMONEDA_EXTRANJERA As Double
            Dim nTOTAL_PESO As Double
            Dim nEQUI_PESOS As Double
            Dim nDIA_MES As Integer = Date.DaysInMonth(Year(nPERI.FechaInicial), Month(nPERI.FechaInicial))
            nMONEDA_EXTRANJERA = nCONC.Item("50").Total
            ' The whole block runs only if 01A has a capture in some slot. If only Cap2 is set,
            ' 01A.Total is not changed and nEQUI_PESOS stays 0, so a defaulted 61 becomes the
            ' negative of 65A.
            If (nCONC.Item("01A").Cap1 <> 0 Or nCONC.Item("01A").Cap2 <> 0 Or nCONC.Item("01A").Cap3 <> 0) Then
                If nCONC.Item("01A").Cap1 <> 0 Then
                    '...........20110318
                    nCONC.Item("01A").Total = (nCONC.Item("01A").Cap1 * gPARAMS02.TipoCambio)
                    nEQUI_PESOS = nCONC.Item("01A").Total / 2
                ElseIf nCONC.Item("01A").Cap3 <> 0 Then
                    nCONC.Item("01A").Total = nCONC.Item("01A").Cap3
                    nEQUI_PESOS = nCONC.Item("01A").Total / 2
                End If
                ' A captured value for 61 wins in the order Cap1, Cap2, Cap3. Only when none is
                ' set is 61 derived from half of 01A.
                If nCONC.Item("61").Cap1 <> 0 Then
                    nCONC.Item("61").Total = nCONC.Item("61").Cap1
                ElseIf nCONC.Item("61").Cap2 <> 0 Then
                    nCONC.Item("61").Total = nCONC.Item("61").Cap2
                ElseIf nCONC.Item("61").Cap3 <> 0 Then
                    nCONC.Item("61").Total = nCONC.Item("61").Cap3
                Else
                    ' For example, nEQUI_PESOS 1000 and 65A 150 give 61 = 850. This value is then
                    ' stored in Cap1 and marked captured with an incidence, so later runs take the
                    ' Cap1 branch above.
                    nCONC.Item("61").Total = nEQUI_PESOS - nCONC.Item("65A").Total
                    nCONC.Item("61").Cap1 = nCONC.Item("61").Total
                    nCONC.Item("61").Capturado = True
                    nCONC.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If
                If nCONC.Item("50").Cap1 <> 0 Then
                    ' Cap1 is kept as captured and Total is Cap1 minus CHEQ, so each further call
                    ' for the same worker gives the same result.
                    nCONC.Item("50").Total = nCONC.Item("50").Cap1 - nCONC.Item("CHEQ").Total
                    nCONC.Item("50").Capturado = True
                    nCONC.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf nCONC.Item("50").Cap2 <> 0 Then
                    nCONC.Item("50").Total = nCONC.Item("50").Cap2
                ElseIf nCONC.Item("50").Cap3 <> 0 Then
                    nCONC.Item("50").Total = nCONC.Item("50").Cap3
                Else
                    ' With no capture, 50 is seeded from 61's total and CHEQ is subtracted. For
                    ' example, 61 = 850 and CHEQ 300 give Cap1 850 and Total 550. After marking it
                    ' captured, later runs take the Cap1 branch.
                    nCONC.Item("50").Cap1 = nCONC.Item("61").Total
                    nCONC.Item("50").Total = nCONC.Item("50").Cap1 - nCONC.Item("CHEQ").Total
                    nCONC.Item("50").Capturado = True
                    nCONC.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0 Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Only regulation codes 80, 86 and 79 are routed, into PGR1, PGR2 and PGR3
            ' respectively, and any other code adds nothing. The taxable part is Total minus
            ' Exento, so Total 1200 with Exento 200 adds 1000. These keys accumulate, so earlier
            ' values carry over unless cleared before.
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

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                     , ByVal Operacion As String)
        Try
            Dim MCONCEPTO As CLS_CONCEPTO
            For Each MCONCEPTO In mCONCEPTOS
                With MCONCEPTO
                    ' Only perceptions whose Total is still zero are filled, so totals already
                    ' computed keep their Total, Exento and Gravado.
                    If .TipoConcepto.Trim.ToUpper = "P" And .Total = 0 Then
                        ' A captured concept takes its first nonzero slot in the order Cap1, Cap2,
                        ' Cap3. A concept that is not captured stays at Total 0.
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                        ' Exento is cleared and Gravado follows Total only when ClaseCon is
                        ' exactly "NORMAL", with no trimming or case change. Any other class gets
                        ' Gravado 0.
                        .Exento = 0
                        .Gravado = IIf(.ClaseCon = "NORMAL", .Total, 0)
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub


    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
              , ByVal AplicaSaldos As Boolean _
              , ByVal Operacion As String)
        Try
            Dim MCONCEPTO As CLS_CONCEPTO
            For Each MCONCEPTO In mCONCEPTOS
                With MCONCEPTO
                    ' Every deduction is handled, whatever its current Total. A captured value
                    ' overrides the total; otherwise, when AplicaSaldos is true, concepts flagged
                    ' IsManejaSaldo are passed to fnCALCULaSALDoCONCEPTo with the operation.
                    If .TipoConcepto.Trim.ToUpper = "D" Then
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        ElseIf AplicaSaldos Then
                            If .IsManejaSaldo Then fnCALCULaSALDoCONCEPTo(MCONCEPTO, mSALDOS, Operacion)
                        End If
                        ' Deductions never carry exempt or taxable amounts, so both are zeroed
                        ' after the total is set.
                        .Exento = 0
                        .Gravado = 0
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim nDiaIngreso As Integer = FechaIngreso.Day
        Dim nMesIngreso As Integer = FechaIngreso.Month
        Dim nFechaConvert As Date
        Dim nCadenaFecha As String

        ' A start date of 29 February becomes the 28th in a year that is not a leap year, so the
        ' built date always exists.
        If nMesIngreso = 2 And nDiaIngreso = 29 Then
            If System.DateTime.IsLeapYear(System.DateTime.Now.Year) = True Then
                nCadenaFecha = nDiaIngreso & "/" & nMesIngreso & "/" & System.DateTime.Now.Year.ToString()
            Else
                nCadenaFecha = nDiaIngreso - 1 & "/" & nMesIngreso & "/" & System.DateTime.Now.Year.ToString()
            End If
        Else
            nCadenaFecha = nDiaIngreso & "/" & nMesIngreso & "/" & System.DateTime.Now.Year.ToString()
        End If

        ' The string is built as day/month/year and parsed with the current culture's date
        ' settings.
        nFechaConvert = Convert.ToDateTime(nCadenaFecha)
        '....................................
        Dim nDias As Integer
        ' DateDiff counts day boundaries from this year's anniversary to now. A positive count
        ' means the anniversary has passed this year, and an anniversary falling today gives 0.
        ' For example, a start day in March with today in June returns this year's date, while
        ' today in February falls back to last year's.
        nDias = DateDiff(Microsoft.VisualBasic.DateInterval.Day, nFechaConvert, System.DateTime.Now)

        If nDias > 0 Then
            Return (nFechaConvert)
        Else
            If nMesIngreso = 2 And nDiaIngreso = 29 Then
                ' The leap-year test is repeated for the previous year, because a 29 February
                ' start may exist in one year and not the other.
                If System.DateTime.IsLeapYear((System.DateTime.Now.Year - 1)) = True Then
                    nCadenaFecha = nDiaIngreso & "/" & nMesIngreso & "/" & System.DateTime.Now.Year - 1
                Else
                    nCadenaFecha = nDiaIngreso - 1 & "/" & nMesIngreso & "/" & System.DateTime.Now.Year - 1
                End If
            Else
                nCadenaFecha = (nDiaIngreso & "/" & nMesIngreso & "/" & System.DateTime.Now.Year - 1)
            End If
            Return Convert.ToDateTime(nCadenaFecha)

        End If

    End Function

End Class
