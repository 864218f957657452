' Fills in the totals of payroll concepts and routes taxable amounts into accumulator concepts,
' working on CLS_CONCEPTO objects held in a CLS_COLLECTION_CONCEPTOS. Type "C" and type "D"
' concepts take their totals from captured values. Deductions that were not captured can instead
' be handed to fnCALCULaSALDoCONCEPTo with the balance collection. fnREGLAMENTO_IMPUESTOS adds a
' concept's taxable part to PGR1, PGR2 or PGR3 according to its Reglamento code.
' fnUltimoAniversario finds the most recent anniversary of a hire date that falls before today.
Imports Core.MINETRA.CLS_FUNCIONES
Imports CORE.ESPIRIT.NOMINA
Imports ESPIRIT.CALCULOS.Formulas.MOD_FUNCIONES
Imports ESPIRIT.CALCULO.Formulas
Imports ESPIRIT.TABLAS.CLS_TABLA
Imports ESPIRIT.TABLAS.CLS_TABLAS
Imports LORVAVEX.ESPIRIT.SP_TablaISR

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

#Region "FORMULARIO PLANTILLAS"


#End Region

#Region "Nomina Regresiva"

#End Region

#Region "FUNCIONES PROTECTED"


    Protected Sub fnAplicaConceptos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                             ByVal Operacion As String)
        Try
            ' Only "C" concepts that are captured and still have a zero Total are filled. The
            ' first nonzero of Cap1, Cap2 and Cap3 wins, so Cap1 = 0 and Cap2 = 150 give a Total
            ' of 150.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "C" And mCONCEPTO.Total = 0 And mCONCEPTO.Capturado Then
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
                    ' Exento and Gravado are reset, so these concepts add nothing as exempt or
                    ' taxed income.
                    mCONCEPTO.Exento = 0.0
                    mCONCEPTO.Gravado = 0.0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaConceptos : " + ex.Message)
        End Try
    End Sub
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable part is Total minus Exento, so Total 1000 with Exento 300 adds 700.
            ' Codes other than 80, 86 and 79 change nothing. If the target key is missing from the
            ' collection, the error is caught and shown.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub




    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal AplicaSaldos As Boolean,
                                     ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Captured "D" concepts take the first nonzero captured value. Uncaptured ones are
                ' handed to fnCALCULaSALDoCONCEPTo only when AplicaSaldos is set and the concept
                ' has IsManejaSaldo. Otherwise they keep whatever Total they already had.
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
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Exento and Gravado are cleared for every "D" concept, captured or not.
                    mCONCEPTO.Exento = 0.0
                    mCONCEPTO.Gravado = 0.0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(FechaIngreso As DateTime) As DateTime
        Dim DiasDiferencia As Integer
        Dim UltimaFecha As DateTime
        ' vDIA holds the month and vMES holds the day. The date text is therefore built day first,
        ' and Convert.ToDateTime reads it under the current culture.
        Dim vDIA As Integer = FechaIngreso.Month
        Dim vMES As Integer = FechaIngreso.Day
        Dim STRFecha As String
        ' A 29 February hire date becomes the 28th in non-leap years, so the date can be parsed.
        If vDIA = 2 And vMES = 29 Then
            If DateTime.IsLeapYear(DateTime.Now.Year) = False Then
                STRFecha = vMES - 1 & "/" & vDIA & "/" & DateTime.Now.Year.ToString()
            Else
                STRFecha = vMES & "/" & vDIA & "/" & DateTime.Now.Year.ToString()
            End If
        Else
            STRFecha = vMES & "/" & vDIA & "/" & DateTime.Now.Year.ToString()
        End If
        UltimaFecha = Convert.ToDateTime(STRFecha)
        ' The whole-day difference is 0 when the anniversary falls today, so that case also
        ' returns the prior year's date.
        DiasDiferencia = DateDiff(DateInterval.Day, UltimaFecha, Date.Now)
        If DiasDiferencia > 0 Then
            Return UltimaFecha
        Else
            ' The anniversary has not passed yet this year, so the same date in the previous year
            ' is built, again with the 29 February adjustment. For example, a hire on day 15 of
            ' month 3, checked in month 1, returns the previous year's day 15 of month 3.
            If vDIA = 2 And vMES = 29 Then
                If DateTime.IsLeapYear(DateTime.Now.Year - 1) = False Then
                    STRFecha = vMES - 1 & "/" & vDIA & "/" & (DateTime.Now.Year - 1).ToString()
                Else
                    STRFecha = vMES & "/" & vDIA & "/" & (DateTime.Now.Year - 1).ToString()
                End If
            Else
                STRFecha = vMES & "/" & vDIA & "/" & (DateTime.Now.Year - 1).ToString()
            End If
            Return Convert.ToDateTime(STRFecha)
        End If

    End Function

#End Region

End Class
