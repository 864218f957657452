' Payroll concept formulas for one worker and period, working on a collection of concepts looked
' up by key, each with three captured values (Cap1, Cap2, Cap3) and a Total. The foreign-currency
' formula rebalances concepts 01A, 61 and 50 from what was captured. The two apply routines turn
' captured values into totals for perceptions ("P") and deductions ("D"), the regulation routine
' adds taxable amounts into the PGR accumulators, and a date helper finds the last hiring
' anniversary. Errors in the formulas are shown in a message box and not rethrown, so any concepts
' already changed stay changed.
Imports System.Windows.Forms

Partial Public Class CLS_GALMETOR
    Implements I_FORMULARIO

#Region "FORMULA 01A DIVISAS EXTRANJERAS"

    ''' <summary>
    ''' Runs only when 01A has some capture. Its total is chosen in the order Cap1, Cap3, Cap2, and
    ''' half of it is the basis for cheque 61. Net 50 is then rebuilt from 61, so 61 must be settled
    ''' before 50.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim varTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim varPeriodo As CLS_PERIODO = mPERIODO
            Dim varConcs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim xDiasDelMes As Integer = DateTime.DaysInMonth(Year(varPeriodo.FechaInicial), Month(varPeriodo.FechaInicial))
            Dim varNETO As Double = varConcs("50").Total
            Dim varMonto1 As Double

            'Validamos si se modifico los Dolares
            If varConcs("01A").Cap1 <> 0 Or varConcs("01A").Cap2 <> 0 Or varConcs("01A").Cap3 <> 0 Then

                'Aplicamos si se modifico dolares
                If varConcs("01A").Cap1 <> 0 Then
                    ' Cap1 is multiplied by the exchange rate: Cap1 = 100 and TipoCambio = 20 give
                    ' a Total of 2000 and a half of 1000.
                    varConcs("01A").Total = varConcs("01A").Cap1 * gPARAMS02.TipoCambio

                ElseIf varConcs("01A").Cap3 <> 0 Then
                    varConcs("01A").Total = varConcs("01A").Cap3
                ElseIf varConcs("01A").Cap2 <> 0 Then
                    ' When only Cap2 is set, it is taken as the amount, as Cap3 is.
                    varConcs("01A").Total = varConcs("01A").Cap2
                End If
                varMonto1 = varConcs("01A").Total / 2

                'modificamos el valor de cheque 
                If varConcs("61").Cap1 <> 0 Then
                    varConcs("61").Total = varConcs("61").Cap1
                ElseIf varConcs("61").Cap2 <> 0 Then
                    varConcs("61").Total = varConcs("61").Cap2
                ElseIf varConcs("61").Cap3 <> 0 Then
                    varConcs("61").Total = varConcs("61").Cap3
                Else
                    ' With no cheque capture, 61 is half of 01A less the total of 65A, so 65A must
                    ' already be computed: 1000 - 150 = 850. The result is stored back as a
                    ' capture and recorded as an incidence for the worker.
                    varConcs("61").Total = varMonto1 - varConcs("65A").Total
                    varConcs("61").Cap1 = varConcs("61").Total
                    varConcs("61").Capturado = True
                    varConcs("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                'Aplicamos el Nuevo Neto
                If varConcs("50").Cap1 <> 0 Then
                    ' Only the Cap1 and default branches mark 50 as captured and record an
                    ' incidence; Cap2 and Cap3 just overwrite the total.
                    varConcs("50").Total = varConcs("50").Cap1 - varConcs("CHEQ").Total
                    varConcs("50").Capturado = True
                    varConcs("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf varConcs("50").Cap2 <> 0 Then
                    varConcs("50").Total = varConcs("50").Cap2
                ElseIf varConcs("50").Cap3 <> 0 Then
                    varConcs("50").Total = varConcs("50").Cap3
                Else
                    ' The cheque amount is recorded in Cap1 as captured, like the cheque, and
                    ' the net is that amount less CHEQ.
                    varConcs("50").Cap1 = varConcs("61").Total
                    ' With 61 = 850 and CHEQ = 300, the net becomes 550.
                    varConcs("50").Total = varConcs("50").Cap1 - varConcs("CHEQ").Total
                    varConcs("50").Capturado = True
                    varConcs("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "FORMULA ISETU"

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            For Each cpt As CLS_CONCEPTO In mCONCEPTOS
                ' A concept matches when its trimmed key appears anywhere inside the ConceptosIETU
                ' text, so a short key also matches as part of a longer one.
                If InStr(gPARAMS02.ConceptosIETU, cpt.Clave.Trim) <> 0 Then

                End If
            Next cpt

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "FUNCIONES"

#Region "APLICA PERCEPCIONES"

    ''' <summary>
    ''' Only perceptions whose Total is still 0 are touched, so totals already set by formulas are
    ''' kept. Captured ones take the first nonzero value in the order Cap1, Cap2, Cap3.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try

            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0 Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    End If
                    Concepto.Exento = 0
                    ' Only the exact class text "NORMAL" is taxed in full; every other class has
                    ' Gravado 0, and Exento is always reset.
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next Concepto

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "REGLAMENTO DE IMPUESTOS"

    ''' <summary>
    ''' Reglamento 80, 86 and 79 route the taxable part to PGR1, PGR2 and PGR3; other values add
    ''' nothing. The amount is added, so calling twice for one concept counts it twice: Total 1000
    ''' and Exento 400 add 600.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "APLICA DEDUCCIONES"

    ''' <summary>
    ''' Unlike perceptions, every deduction is processed whatever its current total. A captured
    ''' value wins; otherwise a balance is computed only when AplicaSaldos is set and the concept
    ''' manages a balance, and any other deduction keeps its Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    Concepto.Exento = 0
                    ' Deductions never carry exempt or taxable parts.
                    Concepto.Gravado = 0
                End If
            Next Concepto

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#End Region

#End Region

#Region "FUNCIONES PERIODOS"

    ''' <summary>
    ''' Returns this year's anniversary when it lies a positive number of days before now, otherwise
    ''' last year's: hired 15/3, today 10/6 gives this year's 15/3, while today 1/2 gives last
    ''' year's.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim varMES As Integer = FechaIngreso.Month
        Dim varDIA As Integer = FechaIngreso.Day
        ' IsLeapYear compared with 0 is true in a non-leap year, so a 29 February hire date falls
        ' back to the 28th.
        Dim varBISIESTO As Integer = IIf(varMES = 2 And varDIA = 29 And DateTime.IsLeapYear(Date.Now.Year) = 0, 1, 0)

        Dim varSTR As String
        If varBISIESTO Then
            varSTR = CStr(varDIA - 1) & "/" & CStr(varMES) & "/" & Date.Now.Year.ToString
        Else
            varSTR = CStr(varDIA) & "/" & CStr(varMES) & "/" & Date.Now.Year.ToString
        End If

        ' The string is built day first, so parsing relies on the current culture reading the day
        ' before the month.
        Dim VarFechaAniverario As Date = Convert.ToDateTime(varSTR)
        Dim varDAYS As Integer = DateDiff(DateInterval.Day, VarFechaAniverario, Date.Now)

        If varDAYS > 0 Then
            Return VarFechaAniverario
        Else
            ' The leap-year check is repeated for the previous year, since that year decides
            ' whether 29 February exists.
            varBISIESTO = IIf(varMES = 2 And varDIA = 29 And DateTime.IsLeapYear(Date.Now.Year - 1) = 0, 1, 0)
            If varBISIESTO Then
                varSTR = CStr(varDIA - 1) & "/" & CStr(varMES) & "/" & CStr(Date.Now.Year - 1)
            Else
                varSTR = CStr(varDIA) & "/" & CStr(varMES) & "/" & CStr(Date.Now.Year - 1)
            End If
            Return Convert.ToDateTime(varSTR)
        End If
    End Function

#End Region

End Class
