' Computes one worker's payroll totals for a period by reading and overwriting the Total of named
' concepts in a shared concept collection, with factors and concept lists taken from the global
' gPARAMS02. Summary concepts such as DEDU, EXEN, 2%SN and BIETU are rebuilt by scanning every
' concept. Net pay is PERC minus DEDU, written to the card, check or cash concept according to the
' worker's payment type. Call order matters: DEDU must exist before the net-pay routines, EXEN
' before c_EXEN_DEDUCIBLE_, and CHEQ before the foreign-currency routine reads it. Every routine
' except fnUltimoAniversario catches its own exception and shows a message box, so a missing
' concept key stops only that routine and leaves earlier writes in place.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports LORVAVEX.ESPIRIT.TiempoExtra_GetMements
Imports System.Math

Imports LORVAVEX.ESPIRIT.MinetraDSConstantsTableAdapters
Imports LORVAVEX.ESPIRIT.MinetraDSConceptosTableAdapters
Imports Procnasa.ESPIRIT.DataSetCalculosTableAdapters
Imports Procnasa.ESPIRIT.MinetraDSNotaNominaTableAdapters
Imports Procnasa.ESPIRIT.MinetraDSEmpresasTableAdapters
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

' -------------------------------------------------------------------------------------------------
' Modificado: 12-Nov-2015: modificar formula c_NO_CALCULADO_INCAPACITADO: cuando hay calculo
'             en cheques (>= 3,001) generaba bug en el monto del efectivo
' -------------------------------------------------------------------------------------------------
Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

#Region " DEDUCCIONES "

    ''' <summary>
    ''' Rebuilds DEDU from scratch by adding the Total of every concept of type "D" flagged
    ''' Totaliza. The reset comes first so that a second call does not add onto the previous sum.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim oConcepto As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each oConcepto In mCONCEPTOS
                If oConcepto.TipoConcepto.Trim = "D" And oConcepto.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += oConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CHEQUE "

    ''' <summary>
    ''' Computes net pay as PERC minus DEDU, clears all three payment concepts, then writes net pay
    ''' into exactly one of them. The payment type is trimmed and upper-cased before comparison. For
    ''' example, PERC 5000, DEDU 1200 and type " cheque " give CHEQ 3800 with TARJ and TOTA at 0. An
    ''' unrecognized type leaves all three at zero.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim TOTAPER As Double
        Try
            With mCONCEPTOS
                TOTAPER = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTAPER
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTAPER
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTAPER
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_ but first handles overdrafts when DEDU is nonzero. It
    ''' passes the worker key, current sequence, net amount and period key to
    ''' CLS_CONCEPTO.CreaSobreGiro. SGIRO receives the shortfall as a positive number, so a net of
    ''' -300 gives SGIRO 300, and a non-negative net gives 0. If DEDU is zero, SGIRO is not written
    ''' and keeps its earlier value. A negative net is still copied into the payment concept.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim NETO_A_RECIBIR, prestamo As Double
        Dim retval As Integer
        Try
            With mCONCEPTOS
                NETO_A_RECIBIR = .Item("PERC").Total - .Item("DEDU").Total

                ' ************** hay prestamos ******************
                If .Item("DEDU").Total <> 0 Then
                    retval = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, NETO_A_RECIBIR, mPERIODO.Clave.Trim)
                    If NETO_A_RECIBIR < 0 Then
                        prestamo = NETO_A_RECIBIR * -1
                        .Item("SGIRO").Total = prestamo

                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETO_A_RECIBIR
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETO_A_RECIBIR
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETO_A_RECIBIR
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    '-----------------------------------------------------------------------------------------
    '    CHEQ1 = EN ESTE CONCEPTO SE CAPTURA SU VALOR EN NOMINA EN MONEDA NACIONAL
    '            POR EL SISTEMA AUTOMATICAMENTE SE BAJAN LAS PERCEPCIONES (DIVISAS EXT TOTAL Y FONACOT2)
    '------------------------------------------------------------------------------------------
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        ' Applies only to card or check workers; for cash workers CHEQ1 keeps its previous value.
        ' CHEQ1 is PERC minus concepts 51, 59, 65 and REDO. For example, PERC 10000 with 51=2000,
        ' 59=500, 65=300 and REDO=0 gives 7200.
        Dim TOTAPER As Double
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    TOTAPER = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                    .Item("CHEQ1").Total = TOTAPER
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU for cash workers only. Unlike c_CHEQ_NOMINA_ELECTRONICA_, it
    ''' does not clear TOTA for other payment types, so an earlier value survives.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region " EXENTOS "

    ''' <summary>
    ''' Sums the Exento of perception concepts whose Total is nonzero. Concept "49" is always added,
    ''' whatever its type or total. The result replaces EXEN rather than adding to it.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim oConcepto As CLS_CONCEPTO
        Dim Exentos As Double
        Try
            Exentos = 0
            For Each oConcepto In mCONCEPTOS
                If (oConcepto.TipoConcepto.Trim = "P" And oConcepto.Total <> 0) Or oConcepto.Clave.Trim = "49" Then
                    Exentos += oConcepto.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = Exentos

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A zero factor exits before EXDED and EXNDE are written, so they keep their
                ' previous values. The factor is a percentage: with 40 and EXEN 1000, EXDED
                ' becomes 400 and EXNDE 600. EXEN must already be computed by
                ' c_EXEN_EXENTOS_NOMINA_.
                If gPARAMS02.FactorSubcidio = 0 Then Exit Function
                '25-nov-2005
                Dim TS As Double = 0
                TS = gPARAMS02.FactorSubcidio / 100
                Dim DEDUCIBLE, NODEDUCIBLE As Double
                DEDUCIBLE = 0 : NODEDUCIBLE = 0
                DEDUCIBLE = .Item("EXEN").Total * TS
                NODEDUCIBLE = .Item("EXEN").Total - DEDUCIBLE
                .Item("EXDED").Total = DEDUCIBLE
                .Item("EXNDE").Total = NODEDUCIBLE
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " IMPUESTOS  "

    ''' <summary>
    ''' Delegates the taxable-perception calculation to GENERA_PERCEPCION_GRAVADA_. Any exception it
    ''' raises is reported here under this routine's name.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " RETENCIONES "

    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim oConcepto As CLS_CONCEPTO
        Dim al As String
        Try
            ' Clears the three accumulators filled by the loop below, so repeated calls do not
            ' stack up.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each oConcepto In mCONCEPTOS
                ' Membership in the configured list is tested on the key wrapped in commas, with
                ' spaces removed from the list, so that key 5 does not match 51. For example, the
                ' list "1, 51," becomes ",1,51," which contains ",51," but not ",5,". A qualifying
                ' perception must also be nonzero and flagged Totaliza.
                al = oConcepto.Clave.Trim & ","
                If InStr("," & gPARAMS02.Conceptos2pSn.Replace(" ", ""), "," & al) And _
                    oConcepto.TipoConcepto.Trim = "P" And oConcepto.Total <> 0 And oConcepto.Totaliza = True Then
                    ' Adds the tax amount (total times the stored factor) to 2%SN and the untaxed
                    ' base to B2%N. With a factor of 0.02, a total of 3000 adds 60 and 3000
                    ' respectively.
                    mCONCEPTOS("2%SN").Total += oConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += oConcepto.Total
                End If

                ' BIETU takes any concept in the IETU list, with no check on type, total or
                ' Totaliza.
                If InStr("," & gPARAMS02.ConceptosIETU.Replace(" ", "") & ",", "," & oConcepto.Clave.Trim & ",") <> 0 Then
                    mCONCEPTOS("BIETU").Total += oConcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " CASOS ESPECIALES "

    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            ' Copies the worker's incapacity and absence day counts into concepts. Then it zeroes
            ' CHEQ for card or check workers, or TOTA for any other payment type, including
            ' unrecognized ones.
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
#End Region

#Region "DIVISAS"
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim DiasMes As Integer
                    DiasMes = System.DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                    Dim SALNET, DIVT As Double
                    With mCONCEPTOS
                        SALNET = .Item("50").Total

                        ' Nothing is recalculated unless at least one capture of 01A is nonzero.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            ' Cap1 is converted with gPARAMS02.TipoCambio, while Cap3 is taken as
                            ' is. For example, Cap1 100 at exchange rate 20 gives 01A 2000 and
                            ' DIVT 1000. If only Cap2 is set, both 01A and DIVT stay at zero.
                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio

                                DIVT = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                DIVT = .Item("01A").Total / 2
                            End If
                            ' Concept 61 takes its first nonzero capture. Otherwise it becomes
                            ' DIVT minus 65A (1000 − 150 = 850) and is stored back as Cap1, marked
                            ' captured, with an incidence inserted for the worker. Later runs
                            ' therefore take the captured branch.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                .Item("61").Total = DIVT - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                            ' Concept 50 subtracts CHEQ from Cap1, so CHEQ must already hold this
                            ' period's value. With no capture, Cap1 defaults to 61's total: 61 at
                            ' 850 with CHEQ 300 gives 50 = 550. Both Cap1 paths mark 50 as
                            ' captured and insert an incidence, while the Cap2 and Cap3 paths copy
                            ' the value without doing so.
                            If .Item("50").Cap1 <> 0 Then
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else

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

#End Region

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim oConcepto As CLS_CONCEPTO
        Try
            For Each oConcepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, oConcepto.Clave.Trim) <> 0 Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills in perceptions whose Total is still zero. Captured ones take their first nonzero
    ''' capture in the order Cap1, Cap2, Cap3. Every zero-total perception has Exento reset to 0 and
    ''' Gravado set to its whole Total only when ClaseCon is "NORMAL", otherwise 0. Perceptions that
    ''' already have a nonzero Total are left untouched, including their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim oConcepto As CLS_CONCEPTO
        Try
            For Each oConcepto In mCONCEPTOS
                If oConcepto.TipoConcepto.Trim.ToUpper = "P" And oConcepto.Total = 0 Then
                    If oConcepto.Capturado Then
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
    ''' Adds the taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 when Reglamento is 80, 86
    ''' or 79. Any other value adds nothing. Because it accumulates, the caller must clear those
    ''' concepts before the first call.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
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

    ''' <summary>
    ''' Processes every deduction whatever its current Total, so a captured value overrides an
    ''' earlier one. Captured deductions take their first nonzero capture. Uncaptured ones are
    ''' recalculated by fnCALCULaSALDoCONCEPTo only when AplicaSaldos is set and the concept tracks
    ''' a balance. Exento and Gravado are always zeroed for deductions.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim oConcepto As CLS_CONCEPTO
        Try
            For Each oConcepto In mCONCEPTOS
                If oConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If oConcepto.Capturado Then
                        If oConcepto.Cap1 <> 0 Then
                            oConcepto.Total = oConcepto.Cap1
                        ElseIf oConcepto.Cap2 <> 0 Then
                            oConcepto.Total = oConcepto.Cap2
                        ElseIf oConcepto.Cap3 <> 0 Then
                            oConcepto.Total = oConcepto.Cap3
                        Else
                            oConcepto.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If oConcepto.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(oConcepto, mSALDOS, Operacion)
                        End If
                    End If
                    oConcepto.Exento = 0
                    oConcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Dias As Integer
        Dim Aniversario As Date
        Dim sFecha As String
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day

        ' Builds this year's anniversary from the hire day and month. A 29 February hire moves to
        ' the 28th in non-leap years, because that date does not exist. The string is parsed by
        ' Convert.ToDateTime as day/month/year, so the result depends on the current culture's
        ' date format.
        If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(DateTime.Now.Year) Then
            sFecha = (Dia - 1) & "/" & Mes & "/" & DateTime.Now.Year.ToString
        Else
            sFecha = Dia & "/" & Mes & "/" & DateTime.Now.Year.ToString
        End If
        Aniversario = Convert.ToDateTime(sFecha)
        Dias = DateDiff(DateInterval.Day, Aniversario, DateTime.Now)
        ' Only a strictly positive day difference counts as an anniversary already reached.
        ' Otherwise the previous year's date is returned. For example, a hire on 15 March checked
        ' on 10 March yields 15 March of the previous year.
        If Dias > 0 Then
            Return Aniversario
        Else
            If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(DateTime.Now.Year - 1) Then
                sFecha = (Dia - 1) & "/" & Mes & "/" & (DateTime.Now.Year - 1)
            Else
                sFecha = Dia & "/" & Mes & "/" & (DateTime.Now.Year - 1)
            End If
            Return Convert.ToDateTime(sFecha)
        End If
    End Function
End Class
