' Payroll routines that work on a shared collection of concepts, each fetched by a code key and
' carrying three capture slots, a Total, an Exento and a Gravado. The foreign currency routine
' settles 01A from its capture, then derives 61 from the exempt half of 01A and 50 from 61 less
' CHEQ. Derived values are written back as Cap1 captures with an incidence for the worker. The
' type P and type D passes set each concept's Total from its first nonzero capture and reset the
' exempt and taxable parts. The D pass sends uncaptured balance-managed concepts to the balance
' routine. Another routine adds taxable amounts into PGR accumulators, and a date routine finds
' the latest hire anniversary.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.SERVICIOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.HERRAMIENTAS

Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO


    'Divisas Extranjeras                          
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Concepts 01A, 61 and 50 are settled in that order because 61 uses the exempt half of 01A
        ' and 50 uses 61. The function has no return type and no Return, so its whole result stays
        ' in the collection.
        Dim _PAGO As Double
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim _Dias_MEs As Integer
        Dim m_Saldo_Inicial As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    mCON = mCONCEPTOS

                    _Dias_MEs = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))


                    _PAGO = mCon.Item("50").Total

                    Dim Exento01 As Double



                    ' If 01A has no capture in any slot, nothing in the collection changes.
                    If mCon.Item("01A").Cap1 <> 0 Or _
                        mCon.Item("01A").Cap2 <> 0 Or _
                        mCon.Item("01A").Cap3 <> 0 Then

                        If mCon.Item("01A").Cap1 <> 0 Then
                            ' Only Cap1 is multiplied by gPARAMS02.TipoCambio, while Cap2 and Cap3
                            ' are taken as they are. For example, Cap1 100 at a rate of 20 gives a
                            ' Total of 2000 and an Exento01 of 1000.
                            mCon.Item("01A").Total = mCon.Item("01A").Cap1 * gPARAMS02.TipoCambio
                            Exento01 = mCon.Item("01A").Total / 2
                        ElseIf mCon.Item("01A").Cap2 <> 0 Then
                            mCon.Item("01A").Total = mCon.Item("01A").Cap2
                            Exento01 = mCon.Item("01A").Total / 2
                        ElseIf mCon.Item("01A").Cap3 <> 0 Then
                            mCon.Item("01A").Total = mCon.Item("01A").Cap3
                            Exento01 = mCon.Item("01A").Total / 2
                        End If

                        ' A capture already present for 61 wins over the derived value, taken from
                        ' the first nonzero slot in the order Cap1, Cap2, Cap3.
                        If mCon.Item("61").Cap1 <> 0 Then
                            mCon.Item("61").Total = mCon.Item("61").Cap1
                        ElseIf mCon.Item("61").Cap2 <> 0 Then
                            mCon.Item("61").Total = mCon.Item("61").Cap2
                        ElseIf mCon.Item("61").Cap3 <> 0 Then
                            mCon.Item("61").Total = mCon.Item("61").Cap3
                        Else

                            ' Exento01 holds the exempt half worked out above. The derived amount
                            ' is stored as a Cap1 capture so it is kept as an incidence for this
                            ' employee.
                            mCon.Item("61").Total = Exento01 - mCon.Item("65A").Total
                            ' Continuing the example, an Exento01 of 1000 less a 65A Total of 300
                            ' leaves 700, which is copied into Cap1.
                            mCon.Item("61").Cap1 = mCon.Item("61").Total
                            mCon.Item("61").Capturado = True
                            mCon.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        If mCon.Item("50").Cap1 <> 0 Then

                            ' A Cap1 capture is reduced by the CHEQ total and stored back into
                            ' Cap1. Cap2 and Cap3 captures are used without that deduction.
                            mCon.Item("50").Cap1 = mCon.Item("50").Cap1 - mCon.Item("CHEQ").Total

                            mCon.Item("50").Total = mCon.Item("50").Cap1
                            mCon.Item("50").Capturado = True
                            mCon.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf mCon.Item("50").Cap2 <> 0 Then
                            mCon.Item("50").Total = mCon.Item("50").Cap2
                        ElseIf mCon.Item("50").Cap3 <> 0 Then
                            mCon.Item("50").Total = mCon.Item("50").Cap3
                        Else

                            ' With no capture for 50, its value becomes 61 less CHEQ, so 700 less
                            ' a CHEQ of 200 gives 500. It is then marked captured with an
                            ' incidence, like 61.
                            mCon.Item("50").Cap1 = mCon.Item("61").Total - mCon.Item("CHEQ").Total

                            mCon.Item("50").Total = mCon.Item("50").Cap1
                            mCon.Item("50").Capturado = True
                            mCon.Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                        End If
                    End If


                End With
            End With

        Catch ex As Exception
            ' The error is shown and the function returns, and any concept updates made before the
            ' failure remain.
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function


    'IETU
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            ' Each concept's trimmed key is searched for inside the gPARAMS02.ConceptosIETU text.
            ' InStr returns a position, and under Option Strict Off any nonzero position counts as
            ' True.
            For Each mCONCEPTO In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    '**************************************************************************
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Only type P concepts whose Total is still 0 are touched, so a Total set earlier,
                ' such as by the foreign currency routine, is kept. The type is trimmed and
                ' upper-cased before the test.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' Uncaptured concepts keep a Total of 0 and so end with Gravado 0.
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
                    mCONCEPTO.Exento = 0 'El Exento no existe al momento de realizar la aplicacion de las Percepciones
                    ' Only class NORMAL counts its Total as taxable, and every other class gets
                    ' Gravado 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim mCon As CLS_CONCEPTO
            ' Codes 80, 86 and 79 send the taxable part to PGR1, PGR2 and PGR3, and any other code
            ' does nothing. The amounts are added rather than assigned, so each concept must pass
            ' only once per run. For example, a Total of 1000 with an Exento of 400 adds 600.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCon = mCONCEPTOS.Item("PGR1")
                    mCon.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 86
                    mCon = mCONCEPTOS.Item("PGR2")
                    mCon.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)


                Case 79
                    mCon = mCONCEPTOS.Item("PGR3")
                    mCon.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select


        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)

        End Try


    End Sub


    '**************************************************************************
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Unlike the P pass, D concepts are processed whatever their current Total, so a
                ' capture always replaces the Total.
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

                        ' The balance calculation runs only for uncaptured concepts, and only when
                        ' AplicaSaldos is set and the concept manages a balance.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion) 'Aqui va el calculo de saldos
                            End If

                        End If

                    End If

                    ' Deductions keep no exempt or taxable part.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0.0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of the hire date on or before today, trying this year first
    ''' and then last year. For example, a hire on 15 Mar 2010 gives 15 Mar 2025 if today is 20 Jun
    ''' 2025, but 15 Mar 2024 if today is 10 Jan 2025.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim vDia As Integer
        Dim vMes As Integer
        Dim vFecha As Date
        Dim vDias As Integer
        vDia = FechaIngreso.Month
        vMes = FechaIngreso.Day
        ' A 29 February hire date maps to the 28th in a non-leap year. vMes holds the day and
        ' vDia the month, and the string is day/month/year, read as such whatever the current
        ' culture.
        If (vDia = 2 And vMes = 29) AndAlso (Date.IsLeapYear(Date.Now.Year) = False) Then
            vFecha = Date.ParseExact((vMes - 1) & "/" & vDia & "/" & Date.Now.Year.ToString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Else
            vFecha = Date.ParseExact(vMes & "/" & vDia & "/" & Date.Now.Year.ToString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        End If
        ' vFecha is at midnight, so an anniversary falling today gives 0 days. That case
        ' returns today's date.
        vDias = DateDiff(DateInterval.Day, vFecha, Date.Now)

        If vDias >= 0 Then
            Return vFecha
        Else
            ' The same leap test is applied to last year. For a hire on 29 Feb 2000 with today on
            ' 10 Jan 2025, 28 Feb 2025 is still ahead, and 2024 is a leap year, so 29 Feb 2024 is
            ' returned.
            If (vDia = 2 And vMes = 29) AndAlso (Date.IsLeapYear(Date.Now.Year - 1) = False) Then
                ' The subtraction binds tighter than &, so the year text is last year's number and
                ' not the current year followed by "-1".
                vFecha = Date.ParseExact((vMes - 1) & "/" & vDia & "/" & Date.Now.Year - 1, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Else
                vFecha = Date.ParseExact(vMes & "/" & vDia & "/" & Date.Now.Year - 1, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            End If
            Return vFecha
        End If
    End Function




End Class
