' Payroll formula routines that fill concept totals in a CLS_COLLECTION_CONCEPTOS keyed by concept
' code, for one worker and period. Captured amounts are read with the same priority throughout:
' the first nonzero of Cap1, Cap2 or Cap3. Some routines write a derived value back into Cap1,
' mark the concept captured and record an incidence for the worker, so later runs treat it as
' captured. Percepciones and deductions are settled by type P and D, and fnREGLAMENTO_IMPUESTOS
' adds the taxable part of a concept into PGR1 to PGR3. Errors are shown in a message box and
' swallowed, which can leave the collection partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, then zeroes one pay
    ''' total chosen by payment type; no value is returned.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo


            ' The payment type is trimmed and uppercased, so " tarjeta " also matches. Any other
            ' type, including an empty one, zeroes TOTA instead of CHEQ.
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
    ''' Derives 01A, 61 and 50 in that order from a captured 01A amount; when 01A has no capture, no
    ''' total is changed.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDias As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mDiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        mDias = .Item("50").Total
                        ' The first of Cap1, Cap2 or Cap3 that is set gives the 01A total and
                        ' mPeSemana.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            Dim mPeSemana As Double
                            If .Item("01A").Cap1 <> 0 Then
                                ' Only a Cap1 amount is converted with the global exchange rate;
                                ' Cap2 and Cap3 are taken as already converted. Example: Cap1 100
                                ' at rate 17 gives a total of 1700 and mPeSemana 850.
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                mPeSemana = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap2 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap2
                                mPeSemana = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                mPeSemana = .Item("01A").Total / 2
                            End If


                            ' A captured 61 overrides the derived value; otherwise 61 is half of
                            ' 01A less 65A, which must already hold its total. Example: 850 - 50 =
                            ' 800.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                .Item("61").Total = mPeSemana - .Item("65A").Total
                                ' Storing the derived value in Cap1 means a later run takes the
                                ' capture branch and keeps this amount even if 01A has changed.
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                            If .Item("50").Cap1 <> 0 Then
                                ' A captured 50 is reduced by the CHEQ total; the capture itself
                                ' keeps its value, so a later run reduces it only once.
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' 50 gets what remains of 61 after the CHEQ total, so 61 must be
                                ' settled first. Example: 8500 - 3000 = 5500. The capture keeps
                                ' 61 before CHEQ.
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


    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Settles percepciones (type P) whose total is still zero; concepts that already have a total
    ''' are skipped, so their Exento and Gravado keep their earlier values.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
            , ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A zero-total concept that is not captured stays at zero but still has its
                    ' Exento and Gravado reset below.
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
                    ' The whole total is taxable only for class NORMAL; any other class leaves
                    ' Gravado at zero. The ClaseCon comparison is exact, with no trimming or case
                    ' folding.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part of one concept to the accumulator chosen by its Reglamento code,
    ''' compared with the character codes of P, V and O. Example: a total of 1000 with 300 exempt
    ''' adds 700. Any other code adds nothing. The sum is cumulative, so each concept must be passed
    ''' only once per calculation.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mPRIMA_DOMINICAL As Double
        Dim mPERCEPCION As Double
        Try
            With mCONCEPTO
                Select Case .Reglamento
                    Case AscW("P"c)
                        With mCONCEPTOS("PGR1")
                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                    Case AscW("V"c)
                        With mCONCEPTOS("PGR2")
                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                    Case AscW("O"c)

                        With mCONCEPTOS("PGR3")

                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Settles each deduction (type D) whatever its current total. A capture wins with the usual
    ''' Cap1, Cap2, Cap3 priority; otherwise the balance routine runs only when AplicaSaldos is true
    ''' and the concept manages a balance.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
            , ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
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
                    ' Deductions are neither exempt nor taxable here, so both values are reset for
                    ' every D concept, captured or not.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso up to today, trying the current year first
    ''' and falling back to the previous one.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim str As String
        Dim fecha As Date
        Dim mes As Integer = FechaIngreso.Month
        Dim DiaIngreso As Integer = FechaIngreso.Day
        Dim mAnioBisiesto As Integer

        ' A hire date of 29 February is moved to the 28th when the current year is not a leap
        ' year, because the 29th cannot be built in that year.
        If (mes = 2 And DiaIngreso = 29) Then
            If Date.IsLeapYear(Date.Now.Year) Then
                mAnioBisiesto = 0
            Else
                mAnioBisiesto = 1
            End If
        End If

        If mAnioBisiesto Then
            str = (DiaIngreso - 1) & "/" & mes & "/" & Date.Now.Year.ToString
        Else
            str = DiaIngreso & "/" & mes & "/" & Date.Now.Year.ToString
        End If
        ' The string is in day/month/year order, and Convert.ToDateTime parses it with the current
        ' culture's date settings, so the result depends on that culture reading the day first.
        fecha = Convert.ToDateTime(str)
        Dim dias As Integer = DateDiff(DateInterval.Day, CDate(fecha), CDate(Date.Now))
        ' Only a positive day count from the anniversary to now keeps this year's date; otherwise
        ' the previous year's date is used. Example: hired on the 15th of month 3 with today in
        ' month 1, the count is negative, so the 15th of month 3 of last year is returned.
        If (dias > 0) Then
            Return fecha
        Else
            Dim bisiesto As Integer
            If (mes = 2 And DiaIngreso = 29) Then
                ' The leap check is repeated for the previous year, because that year's 29
                ' February may exist even when this year's does not.
                If Date.IsLeapYear(Date.Now.Year - 1) Then
                    bisiesto = 0
                Else
                    bisiesto = 1
                End If
            End If

            If (bisiesto) Then
                str = (DiaIngreso - 1) & "/" & mes & "/" & Date.Now.Year - 1
            Else
                str = DiaIngreso & "/" & mes & "/" & Date.Now.Year - 1
            End If
            Return Convert.ToDateTime(str)
        End If


    End Function

End Class
End Namespace
