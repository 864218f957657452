' Works out payroll concept totals for one worker and period by reading and writing entries of a
' concept collection keyed by code, such as 01A, 61, 50, CHEQ and TOTA. The foreign-currency
' routine chains its results: 01A feeds 61 and 61 feeds 50, so the order of its steps matters, and
' the values it writes back into Cap1 are kept by later runs. The perception and deduction passes
' fill each total from the first nonzero capture field and reset the exempt and taxable parts. The
' tax-rule helper adds taxable amounts into PGR1 to PGR3. Each routine catches its own errors and
' shows them in a message box instead of passing them on.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_MOS
	Implements I_FORMULARIO
	
	
    ''' <summary>
    ''' Copies the incapacity and absence day counts into DINCAP and DAUS, then zeroes one payment
    ''' concept: CHEQ when the trimmed, upper-cased payment type is TARJETA or CHEQUE, otherwise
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
	
	
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim ua, td As Integer
                        td = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim C50 As Double = mCONCEPTOS("50").Total

                        With mCONCEPTOS
                            ' Nothing happens unless at least one 01A capture field is nonzero.
                            ' Doubles used as conditions below count as true when nonzero. If only
                            ' Cap2 is set, 01A's total is left untouched and the half amount stays
                            ' 0, so a derived 61 is just the negative of 65A.
                            If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                                Dim MEDIA_HORA As Double
                                If mCONCEPTOS("01A").Cap1 Then
                                    ' Cap1 is treated as a foreign amount and converted with the
                                    ' global exchange rate, while Cap3 is taken as already
                                    ' converted. With Cap1 at 100 and a rate of 20, Total is 2000
                                    ' and the half is 1000.
                                    mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                                    MEDIA_HORA = mCONCEPTOS.Item("01A").Total / 2
                                Else
                                    If mCONCEPTOS("01A").Cap3 Then
                                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap3
                                        MEDIA_HORA = mCONCEPTOS.Item("01A").Total / 2
                                    End If
                                End If

                                ' 61 takes the first nonzero value of Cap1, Cap2 and Cap3, and is
                                ' derived only when all three are zero.
                                If mCONCEPTOS.Item("61").Cap1 Then
                                    mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap1
                                Else
                                    If mCONCEPTOS.Item("61").Cap2 Then
                                        mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap2
                                    Else
                                        If mCONCEPTOS.Item("61").Cap3 Then
                                            mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap3
                                        Else
                                            ' With the half at 1000 and a 65A total of 150, 61
                                            ' becomes 850. Writing it into Cap1 and marking it
                                            ' captured makes any later run take the Cap1 branch
                                            ' and keep 850 instead of deriving it again.
                                            mCONCEPTOS.Item("61").Total = MEDIA_HORA - mCONCEPTOS("65A").Total
                                            mCONCEPTOS.Item("61").Cap1 = mCONCEPTOS.Item("61").Total
                                            mCONCEPTOS.Item("61").Capturado = True
                                            mCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                                        End If
                                    End If
                                End If

                                If mCONCEPTOS("50").Cap1 Then
                                    ' Cap1 keeps the captured amount before CHEQ, and each run
                                    ' subtracts CHEQ from it into Total.
                                    mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                                    ' 50 is marked captured and an incident is recorded under the
                                    ' worker's key on every run that passes through this branch.
                                    mCONCEPTOS.Item("50").Capturado = True
                                    mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                                Else
                                    If mCONCEPTOS("50").Cap2 Then
                                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap2
                                    Else
                                        If mCONCEPTOS("50").Cap3 Then
                                            mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap3
                                        Else
                                            ' Reads the 61 total set above, so 61 must be worked
                                            ' out before 50. With 850 and a CHEQ of 300, Cap1
                                            ' keeps 850 and Total becomes 550.
                                            mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("61").Total
                                            mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                                            mCONCEPTOS.Item("50").Capturado = True
                                            mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                                        End If
                                    End If
                                End If
                            End If
                        End With

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)

        End Try
    End Function
	
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' InStr returns the 1-based position of the key in the list text, so any nonzero
                ' position counts as a match. Because this is a substring test, a short key also
                ' matches when it appears inside a longer one.
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim, CompareMethod.Binary) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)

        End Try
    End Function
	

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    ' Only perceptions whose total is still zero are filled in. Totals already set
                    ' by formulas such as the one above therefore keep their value and their
                    ' exempt and taxable parts. A perception that is not captured and has a zero
                    ' total stays at zero.
                    If .TipoConcepto.Trim.ToUpper = "P" And .Total = 0 Then
                        If .Capturado Then
                            If .Cap1 Then
                                .Total = .Cap1
                            Else
                                If .Cap2 Then
                                    .Total = .Cap2
                                Else
                                    If .Cap3 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        End If
                        .Exento = 0
                        ' The whole total is taxable for concepts of class NORMAL, and any other
                        ' class gets a taxable amount of zero. The exempt part is zero in both
                        ' cases.
                        .Gravado = IIf(.ClaseCon = "NORMAL", CDbl(.Total), 0)
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub


		
    ''' <summary>
    ''' Adds the taxable part of one concept, its total minus its exempt amount, to a running total
    ''' chosen by its rule number: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3, and other numbers add
    ''' nothing. A total of 1000 with 300 exempt adds 700. The targets only grow, so calling this
    ''' twice for the same concept counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 79 + 1, 79 + 7, 79 + 0
                    Select Case mCONCEPTO.Reglamento
                        Case 79 + 1 '80
                            With mCONCEPTOS.Item("PGR1")
                                .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                            End With
                        Case 79 + 7 '86
                            With mCONCEPTOS.Item("PGR2")
                                .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                            End With

                        Case 79 + 0 '79
                            With mCONCEPTOS.Item("PGR3")
                                .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                            End With
                    End Select
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

  
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
        ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    ' Unlike perceptions, deductions are handled whatever their current total.
                    ' Captured ones are overwritten from the first nonzero capture field on each
                    ' run. Non-captured ones keep their total unless balances apply and the
                    ' concept carries a balance.
                    If .TipoConcepto.Trim.ToUpper = "D" Then
                        If .Capturado Then
                            If .Cap1 Then
                                .Total = .Cap1
                            Else
                                If .Cap2 Then
                                    .Total = .Cap2
                                Else
                                    If .Cap3 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else
                            If AplicaSaldos Then
                                If .IsManejaSaldo Then
                                    fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                                End If
                            End If
                        End If
                        ' Deductions always leave with their exempt and taxable amounts at zero.
                        .Exento = 0
                        .Gravado = 0
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that falls strictly before today. It
    ''' builds the date as day/month/year text and parses it with the current culture, so it relies
    ''' on a culture that reads the day first. A hire day of 29 February becomes 28 February in a
    ''' non-leap year.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim UltimoAniv As String
        Dim dFecha As Date
        Dim iMes, iDia As Integer
        iMes = FechaIngreso.Month
        iDia = FechaIngreso.Day

        If Not DateTime.IsLeapYear(Now.Year) And iMes = 2 And iDia = 29 Then
            UltimoAniv = iDia - 1 & "/" & iMes & "/" & Now.Year.ToString
        Else
            UltimoAniv = iDia & "/" & iMes & "/" & Now.Year.ToString
        End If
        dFecha = Convert.ToDateTime(UltimoAniv)


        Dim NumDias As Integer = DateDiff(DateInterval.Day, dFecha, System.DateTime.Now)
        ' DateDiff counts day boundaries, so on the anniversary itself the difference is 0 and the
        ' previous year's date is returned. Hired on the 15th of month 3 and run on the 10th of
        ' month 6, the date is 87 days past and this year's date comes back. Run in month 2, it is
        ' still ahead, so last year's date is used.
        If NumDias > 0 Then
            Return dFecha
        Else
            If Not DateTime.IsLeapYear(Now.Year - 1) And iMes = 2 And iDia = 29 Then
                ' Subtraction binds tighter than &, so the year is reduced by one before it is
                ' joined into the text.
                UltimoAniv = iDia - 1 & "/" & iMes & "/" & System.DateTime.Now.Year - 1
            Else
                UltimoAniv = iDia & "/" & iMes & "/" & Now.Year - 1
            End If
            Return Convert.ToDateTime(UltimoAniv)
        End If

    End Function


End Class
