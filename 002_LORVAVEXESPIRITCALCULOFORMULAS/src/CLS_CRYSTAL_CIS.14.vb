' Calculates amounts for concepts in a concept collection looked up by key, using worker data,
' period dates and the global parameters in gPARAMS02. The formula methods write Total, Cap1 and
' Capturado on concept entries in place, so later formulas see what earlier ones stored. The
' foreign-currency formula must settle concept 61 before 50, because 50 falls back to 61's total,
' and it reads CHEQ and 65A as they already stand. The helper methods fill perception ("P") and
' deduction ("D") totals from captured values, checking Cap1, then Cap2, then Cap3. They also add
' taxable amounts into the PGR1 to PGR3 totals and find the most recent hiring anniversary. Every
' method catches its own exceptions and shows them in a message box, so a failure leaves the
' changes made before it in place.
#Region " Imports "

Imports System.Windows.Forms
Imports System.IO.StreamWriter
Imports System.Environment
Imports System.Drawing
Imports System.DateTime
Imports System.Math
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateInterval
Imports Microsoft.VisualBasic.FirstDayOfWeek
Imports Microsoft.VisualBasic.FirstWeekOfYear
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.Conversion

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS.CONSOFT


Imports System.Net.Mail

#End Region


Partial Public Class CLS_CRYSTAL_CIS
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region " FORMULAS "


#Region " CUANDO ESTA INCAPACITADO NO SE LE HACE CALCULO ALGUNO "


    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, then zeroes one payout
    ''' total: CHEQ for card or cheque payment, TOTA for any other payment type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Both sides are trimmed and upper-cased, so "tarjeta " also counts as card payment.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                mCONCEPTOS("CHEQ").Total = 0

            Else

                mCONCEPTOS("TOTA").Total = 0

            End If

        Catch ex As Exception
            ' A failure here is reported but not rethrown, so DINCAP or DAUS may already hold
            ' their new values.
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 01A   DIVISAS EXTRANJERAS "


    ''' <summary>
    ''' Nothing happens unless concept 01A has at least one nonzero capture.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PENSION_ALIMENTICIA As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                        Dim CHEQUE As Double = mCONCEPTOS("50").Total

                        If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or mCONCEPTOS("01A").Cap3 <> 0 Then

                            If mCONCEPTOS("01A").Cap1 <> 0 Then
                                ' Cap1 is converted at the exchange rate, for example 100 × 20 =
                                ' 2000, which gives a half of 1000 for PENSION_ALIMENTICIA.
                                mCONCEPTOS("01A").Total = (mCONCEPTOS("01A").Cap1) * gPARAMS02.TipoCambio
                                PENSION_ALIMENTICIA = mCONCEPTOS("01A").Total / 2
                            ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                                mCONCEPTOS("01A").Total = (mCONCEPTOS("01A").Cap3)
                                PENSION_ALIMENTICIA = mCONCEPTOS("01A").Total / 2
                            End If
                            ' A value captured for 61 takes priority over the computed one,
                            ' checking Cap1 first, then Cap2, then Cap3.
                            If mCONCEPTOS("61").Cap1 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                            ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                            ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                            Else
                                ' With a half of 1000 and a 65A total of 150, 61 becomes 850. That
                                ' amount is stored back as a capture and recorded as an incidence
                                ' for the worker's key.
                                mCONCEPTOS("61").Total = (PENSION_ALIMENTICIA) - mCONCEPTOS("65A").Total
                                mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                                mCONCEPTOS("61").Capturado = True
                                mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            If mCONCEPTOS("50").Cap1 <> 0 Then
                                ' Cap1 keeps the amount before CHEQ is subtracted, and the
                                ' Total is the amount after CHEQ is subtracted.
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                            ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                            Else
                                ' With no capture for 50, it takes 61's total, for example 850,
                                ' and subtracts CHEQ, for example 300, to give 550. 50 is then
                                ' marked captured and recorded like a manual entry.
                                mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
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


    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' InStr returns a 1-based position, so any nonzero result counts as true. The test
                ' is a substring match, so a short key also matches inside a longer one in the
                ' list.
                If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " FUNCIONES "

    ''' <summary>
    ''' For each perception whose total is still zero, a captured value is applied when there is
    ''' one. Exento and Gravado are then reset, so the whole total counts as taxable for NORMAL
    ''' class and nothing is taxable otherwise.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' Perceptions that already have a nonzero total are skipped, so amounts and splits
                ' set by earlier formulas are not overwritten.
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
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 for regulation 80, 86 or
    ''' 79; any other value adds nothing. The amount is added, not assigned, so calling this twice
    ''' for one concept counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike perceptions, every deduction is processed whatever its current total. A captured
    ''' value wins, otherwise a balance is applied only when AplicaSaldos is set and the concept
    ''' keeps a balance. Exento and Gravado always end at zero.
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
                    ElseIf AplicaSaldos Then
                        If Concepto.IsManejaSaldo Then
                            ' The balance calculation is done in MOD_FUNCIONES, using the balances
                            ' collection and the operation name passed in.
                            MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                        End If
                    End If
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if it has arrived, otherwise last year's. A
    ''' 29 February hire date becomes 28 February in a non-leap year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        Dim Fecha As DateTime
        Dim sFecha As String
        Dim Dias As Integer

        If (Mes = 2 And Dia = 29) AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year) Then
            sFecha = (Dia - 1) & "/" & Mes & "/" & DateTime.Now.Year.ToString
        Else
            sFecha = Dia & "/" & Mes & "/" & DateTime.Now.Year.ToString
        End If

        ' The string is built as day/month/year and parsed with the current culture, so this
        ' depends on a culture that reads the day first.
        Fecha = Convert.ToDateTime(sFecha)
        Dias = CInt(DateDiff(DateInterval.Day, Fecha, DateTime.Now))

        ' DateDiff counts day boundaries from midnight, so an anniversary falling today gives
        ' 0 and is returned. For example, hired 15/3/2010 and today
        ' 10/3/2024, 15/3/2024 has not passed, so 15/3/2023 is returned.
        If Dias >= 0 Then
            Return Fecha
        Else
            ' For example, when the current year is a leap year and 29 February has not arrived
            ' yet, the previous year is not a leap year, so 28 February of that year is returned.
            If (Mes = 2 And Dia = 29) AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                sFecha = (Dia - 1) & "/" & Mes & "/" & (DateTime.Now.Year - 1)
            Else
                sFecha = Dia & "/" & Mes & "/" & (DateTime.Now.Year - 1)
            End If
            Return Convert.ToDateTime(sFecha)
        End If
    End Function

#End Region

End Class
