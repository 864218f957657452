' Payroll concept rules for one worker and period, all working on a collection of concepts looked
' up by key. Each rule reads and overwrites the Total, Cap1–Cap3, Capturado, Exento and Gravado
' values that the other rules share. Wherever a Total comes from captured values, the first
' nonzero of Cap1, Cap2 and Cap3 wins. The foreign currency rule chains 01A into 61 and then into
' 50, and it reads the 65A and CHEQ totals as they already stand. Errors are shown in a message
' box and then swallowed, so any concepts changed before the failure keep their new values.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONSTANTES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Partial Public Class CLS_IXNOMEX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
#Region "{----- Conceptos de nomina -----}"

    ''' <summary>
    ''' Copies the worker's incapacity and absence day counts into DINCAP and DAUS, then zeroes one
    ''' payment concept based on the payment type. The function declares no return value, so it
    ''' returns Nothing.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' The match ignores case and surrounding spaces, so " tarjeta " counts as TARJETA. Any
            ' other value, including an empty one, zeroes TOTA instead. If TipoPago is Nothing,
            ' the Trim call throws after DINCAP and DAUS are already set.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0

            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Does nothing unless 01A has a nonzero captured value.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim Concepto50 As Double = 0
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
            Dim Dolares As Double
            Concepto50 = mCONCEPTOS_("50").Total
            ' A nonzero Cap2 or Cap3 is taken as the 01A total as is.
            If mCONCEPTOS_("01A").Cap1 <> 0 Or mCONCEPTOS_("01A").Cap2 <> 0 Or mCONCEPTOS_("01A").Cap3 <> 0 Then
                ' Only Cap1 is converted with the exchange rate. For example, Cap1 = 100 and
                ' TipoCambio = 20 give a Total of 2000 and Dolares of 1000. Cap2 and Cap3 are used
                ' as they are, and Dolares is always half of the 01A total.
                If mCONCEPTOS_("01A").Cap1 <> 0 Then
                    mCONCEPTOS_("01A").Total = mCONCEPTOS_("01A").Cap1 * gPARAMS02.TipoCambio
                    Dolares = (mCONCEPTOS_("01A").Total) / 2
                ElseIf mCONCEPTOS_("01A").Cap2 <> 0 Then
                    mCONCEPTOS_("01A").Total = mCONCEPTOS_("01A").Cap2
                    Dolares = (mCONCEPTOS_("01A").Total) / 2
                ElseIf mCONCEPTOS_("01A").Cap3 <> 0 Then
                    mCONCEPTOS_("01A").Total = mCONCEPTOS_("01A").Cap3
                    Dolares = (mCONCEPTOS_("01A").Total) / 2
                End If
                ' 61 uses its own captured value if it has one. Otherwise it is Dolares minus the
                ' 65A total, which must already be computed. For example, 1000 − 150 gives 850,
                ' which is stored back into Cap1 and flagged as captured. A later pass then takes
                ' the Cap1 branch and keeps 850 even if 01A or 65A has changed.
                If mCONCEPTOS_("61").Cap1 <> 0 Then
                    mCONCEPTOS_("61").Total = mCONCEPTOS_("61").Cap1
                ElseIf mCONCEPTOS_("61").Cap2 <> 0 Then
                    mCONCEPTOS_("61").Total = mCONCEPTOS_("61").Cap2
                ElseIf mCONCEPTOS_("61").Cap3 <> 0 Then
                    mCONCEPTOS_("61").Total = mCONCEPTOS_("61").Cap3
                Else
                    mCONCEPTOS_("61").Total = Dolares - (mCONCEPTOS_("65A").Total)

                    'AGREGADO EL 21 DE MAYO
                    mCONCEPTOS_("61").Cap1 = mCONCEPTOS_("61").Total
                    mCONCEPTOS_("61").Capturado = True
                    mCONCEPTOS_("61").InsertIncidencia(mTRABAJADOR.Clave)

                End If

                If mCONCEPTOS_("50").Cap1 <> 0 Then
                    ' Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ from it into
                    ' Total.
                    mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap1 - mCONCEPTOS_("CHEQ").Total
                    '09/2018 modificaciones*****************************************************************
                    mCONCEPTOS_("50").Capturado = True
                    mCONCEPTOS_("50").InsertIncidencia(mTRABAJADOR.Clave)

                    '**********************************************************************************************

                ElseIf mCONCEPTOS_("50").Cap2 <> 0 Then
                    ' Unlike the Cap1 case, Cap2 and Cap3 are taken without subtracting CHEQ, and
                    ' they are not flagged as captured.
                    mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap2
                ElseIf mCONCEPTOS_("50").Cap3 <> 0 Then
                    mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap3
                Else


                    ' With nothing captured, 50 starts from the 61 total. For example, 850 with a
                    ' CHEQ of 300 stores Cap1 = 850 and Total = 550. Later passes then use the
                    ' Cap1 branch, which subtracts the current CHEQ from 850 again.
                    mCONCEPTOS_("50").Cap1 = mCONCEPTOS_("61").Total

                    mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap1 - mCONCEPTOS_("CHEQ").Total
                    mCONCEPTOS_("50").Capturado = True

                    mCONCEPTOS_("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' InStr returns the match position, and any nonzero position counts as True. Matching is by
    ''' substring, so a key contained within a longer listed key also matches.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim Con As CLS_CONCEPTO
            For Each Con In mCONCEPTOS
                If InStr(gParams02.ConceptosIETU, Con.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try

    End Function
#End Region

#Region "{------ Aplica Percepciones ------}"
    ''' <summary>
    ''' Only perceptions of type P whose Total is still zero are handled, so totals set by earlier
    ''' rules are kept. A captured concept takes its first nonzero Cap value, and an uncaptured one
    ''' stays at zero. Exento is reset to zero for every concept handled. Gravado equals Total only
    ''' when ClaseCon is exactly "NORMAL", with no trimming and matching case.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim oCpto As CLS_CONCEPTO
            For Each oCpto In mCONCEPTOS
                If oCpto.TipoConcepto.Trim.ToUpper = "P" And oCpto.Total = 0 Then
                    If oCpto.Capturado Then
                        If oCpto.Cap1 <> 0 Then
                            oCpto.Total = oCpto.Cap1
                        ElseIf oCpto.Cap2 <> 0 Then
                            oCpto.Total = oCpto.Cap2
                        ElseIf oCpto.Cap3 <> 0 Then
                            oCpto.Total = oCpto.Cap3
                        Else
                            oCpto.Total = 0
                        End If
                    End If
                    oCpto.Exento = 0

                    oCpto.Gravado = IIf(oCpto.ClaseCon = "NORMAL", oCpto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the taxable part of a concept, Total minus Exento, into an accumulator picked by
    ''' Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3. Other values change nothing. For
    ''' example, a Total of 1000 with 400 exempt under rule 80 adds 600 to PGR1. Because it adds,
    ''' calling it twice for the same concept counts the amount twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCpto As CLS_CONCEPTO
            Select Case mCONCEPTO.Reglamento
                Case 80
                    oCpto = mCONCEPTOS("PGR1")
                    oCpto.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    oCpto = mCONCEPTOS("PGR2")
                    oCpto.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    oCpto = mCONCEPTOS("PGR3")
                    oCpto.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Every D concept is processed whatever its current Total. A captured one is overwritten using
    ''' Cap precedence and falls to zero when all three Cap values are zero. An uncaptured one is
    ''' recalculated only when AplicaSaldos is set and the concept keeps a balance; otherwise its
    ''' Total is left unchanged. Exento and Gravado are zeroed for all deductions.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim oCpto As CLS_CONCEPTO
            For Each oCpto In mCONCEPTOS
                If oCpto.TipoConcepto.Trim.ToUpper = "D" Then
                    If oCpto.Capturado Then
                        If oCpto.Cap1 <> 0 Then
                            oCpto.Total = oCpto.Cap1
                        ElseIf oCpto.Cap2 <> 0 Then
                            oCpto.Total = oCpto.Cap2
                        ElseIf oCpto.Cap3 <> 0 Then
                            oCpto.Total = oCpto.Cap3
                        Else
                            oCpto.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If oCpto.IsManejaSaldo Then fnCALCULaSALDoCONCEPTo(oCpto, mSALDOS, Operacion)
                        End If
                    End If
                    oCpto.Exento = 0
                    oCpto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub

#End Region

End Class
