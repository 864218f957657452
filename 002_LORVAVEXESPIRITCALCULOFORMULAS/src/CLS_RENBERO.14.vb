' Payroll formula routines that read a worker, a period and a collection of concepts keyed by
' code, and write Total, Cap, Exento and Gravado values back into those concept objects. Captured
' amounts are always taken in priority order Cap1, then Cap2, then Cap3. Some routines derive a
' value, store it in Cap1, flag the concept as captured and record an incidencia under the
' worker's Clave. Every method except fnUltimoAniversario catches its own errors and shows them in
' a message box, so a missing concept key ends that method's remaining steps without reaching the
' caller. fnUltimoAniversario works apart from the concepts, finding the latest anniversary of a
' hire date that is not after today.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Copies the worker's incapacity and absence day counts into the DINCAP and DAUS
            ' concepts.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' The payment type is trimmed and upper-cased, so "tarjeta " also matches; card or
            ' cheque zeroes CHEQ, and any other type zeroes TOTA instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch objError As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & objError.Message)
        End Try

    End Function
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mtraTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mD As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim intDIAS_DEL_MES As Integer
            Dim dblcapSueldo1 As Double
            Dim dblSUELDO_NORMAL As Double
            Dim dblTOTAL01A As Double
            intDIAS_DEL_MES = Date.DaysInMonth(Year(mD.FechaInicial), Month(mD.FechaInicial))
            dblTOTAL01A = mC.Item("50").Total
            ' Nothing is calculated unless 01A has a Cap1 or Cap3 value; Cap2 is not considered
            ' for 01A.
            If mC.Item("01A").Cap1 <> 0 Or mC.Item("01A").Cap3 <> 0 Then
                If mC.Item("01A").Cap1 <> 0 Then
                    ' Cap1 is converted with gPARAMS02.TipoCambio, while Cap3 is used as is; half
                    ' of the result becomes dblSUELDO_NORMAL, e.g. Cap1 100 at TipoCambio 20 gives
                    ' Total 2000 and 1000.
                    mC.Item("01A").Total = mC.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    dblSUELDO_NORMAL = mC.Item("01A").Total / 2
                ElseIf mC.Item("01A").Cap3 <> 0 Then
                    mC.Item("01A").Total = mC.Item("01A").Cap3
                    dblSUELDO_NORMAL = mC.Item("01A").Total / 2
                End If
                If mC.Item("61").Cap1 <> 0 Then
                    mC.Item("61").Total = mC.Item("61").Cap1
                ElseIf mC.Item("61").Cap2 <> 0 Then
                    mC.Item("61").Total = mC.Item("61").Cap2
                ElseIf mC.Item("61").Cap3 <> 0 Then
                    mC.Item("61").Total = mC.Item("61").Cap3
                Else
                    ' With no captured 61 value, 61 is half of 01A minus the current 65A total,
                    ' e.g. 1000 - 150 = 850; it is saved into Cap1 and recorded as an incidencia.
                    mC.Item("61").Total = (dblSUELDO_NORMAL - mC.Item("65A").Total)
                    mC.Item("61").Cap1 = mC.Item("61").Total

                    mC.Item("61").Capturado = True
                    Call mC.Item("61").InsertIncidencia(mTRABAJADOR.Clave)

                End If
                If mC.Item("50").Cap1 <> 0 Then
                    ' Concept 50 is net of whatever CHEQ already holds, so CHEQ must be set before
                    ' this runs.
                    mC.Item("50").Total = mC.Item("50").Cap1 - mC.Item("CHEQ").Total
                    mC.Item("50").Capturado = True

                    Call mC.Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                ElseIf mC.Item("50").Cap2 <> 0 Then
                    mC.Item("50").Total = mC.Item("50").Cap2
                ElseIf mC.Item("50").Cap3 <> 0 Then
                    mC.Item("50").Total = mC.Item("50").Cap3
                Else
                    ' With no captured 50 value, 50 starts from 61's total, e.g. 850 with CHEQ 0
                    ' gives 850, and is then recorded like a captured value.
                    mC.Item("50").Cap1 = CDbl(mC.Item("61").Total)
                    mC.Item("50").Total = mC.Item("50").Cap1 - mC.Item("CHEQ").Total
                    mC.Item("50").Capturado = True

                    Call mC.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If


        Catch objError As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & objError.Message)
        End Try


    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            For Each obj As CLS_CONCEPTO In mCONCEPTOS
                ' InStr returns a position that converts to True when nonzero, so this is a
                ' substring match of the concept code against the ConceptosIETU text.
                If InStr(gPARAMS02.ConceptosIETU, obj.Clave.Trim) Then

                End If

            Next obj

        Catch objError As Exception
            MessageBox.Show("c_IETU() : " & objError.Message)
        End Try


    End Function
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim objCon As CLS_CONCEPTO
        Try
            For Each objCon In mCONCEPTOS
                ' Only perceptions whose Total is still zero are touched, so totals already set by
                ' earlier formulas such as c_01A_DIVISAS_EXTRANJERAS_ are kept.
                If objCon.TipoConcepto.Trim.ToUpper = "P" And objCon.Total = 0 Then
                    If objCon.Capturado Then
                        If objCon.Cap1 <> 0 Then
                            objCon.Total = objCon.Cap1

                        ElseIf objCon.Cap2 <> 0 Then
                            objCon.Total = objCon.Cap2

                        ElseIf objCon.Cap3 <> 0 Then
                            objCon.Total = objCon.Cap3
                        Else
                            objCon.Total = 0
                        End If
                    End If
                    ' Exento is reset and the whole Total is taxed only when ClaseCon equals
                    ' "NORMAL" exactly, compared without trimming or case folding; a non-captured
                    ' perception keeps Total 0 and so gets Gravado 0.
                    objCon.Exento = 0
                    objCon.Gravado = IIf(objCon.ClaseCon = "NORMAL", objCon.Total, 0)
                End If
            Next
        Catch objError As Exception
            MessageBox.Show("fnAplicaPercepciones : " & objError.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable part, Total minus Exento, is added to PGR1, PGR2 or PGR3; any other
            ' Reglamento value adds nothing, and calling this twice for one concept counts it
            ' twice.
            Select Case mCONCEPTO.Reglamento
                Case 80 '"P"
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 '"V"
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 '"O"
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select
        Catch objError As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & objError.Message)
        End Try

    End Sub


    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim objCon As CLS_CONCEPTO

        Try
            For Each objCon In mCONCEPTOS
                ' Unlike perceptions, deductions are processed whatever their current Total is.
                If objCon.TipoConcepto.Trim.ToUpper = "D" Then
                    If objCon.Capturado Then
                        If objCon.Cap1 <> 0 Then
                            objCon.Total = objCon.Cap1

                        ElseIf objCon.Cap2 <> 0 Then
                            objCon.Total = objCon.Cap2

                        ElseIf objCon.Cap3 <> 0 Then
                            objCon.Total = objCon.Cap3
                        Else
                            objCon.Total = 0
                        End If
                    Else
                        ' A non-captured deduction is only recalculated from balances when
                        ' AplicaSaldos is set and the concept manages a balance; otherwise its
                        ' Total is left unchanged.
                        If AplicaSaldos Then
                            If objCon.IsManejaSaldo Then
                                Call MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(objCon, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions always end with zero exempt and zero taxable amounts.
                    objCon.Exento = 0
                    objCon.Gravado = 0
                End If
            Next
        Catch objError As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & objError.Message)
        End Try


    End Sub
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim MyMes As Integer = FechaIngreso.Month
        Dim MyDia As Integer = FechaIngreso.Day
        Dim MyUltimo As Integer
        Dim MyStrFecha As String
        Dim MyDate20 As Date
        Dim MyDif20 As Integer
        MyUltimo = 0

        ' A 29 February hire date falls back to 28 February when the current year is not a leap
        ' year, so the date string below always parses.
        If MyMes = 2 And MyDia = 29 Then
            If System.DateTime.IsLeapYear(Now.Year) Then
                MyUltimo = 0
            Else
                MyUltimo = 1
            End If
        End If

        If MyUltimo = 1 Then
            ' The date is built as day/month/year text and parsed with a fixed "d/M/yyyy" pattern
            ' and invariant culture, so the machine's regional date format has no effect.
            MyStrFecha = MyDia - 1 & "/" & MyMes & "/" & CStr(Now.Year)
        Else
            MyStrFecha = MyDia & "/" & MyMes & "/" & CStr(Now.Year)
        End If

        'Verifica si la fecha es futura
        MyDate20 = Date.ParseExact(MyStrFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff counts midnight crossings, so an anniversary falling today gives 0 and
        ' today's date is returned.
        MyDif20 = DateDiff(DateInterval.Day, MyDate20, Now)
        ' A non-negative difference means this year's anniversary is today or already past, so it
        ' is the latest one.
        If MyDif20 >= 0 Then

            Return MyDate20
        End If

        'ultimo de febrero.
        If MyMes = 2 And MyDia = 29 Then
            ' Otherwise the anniversary in the previous year is used, with the same 29 February
            ' check made against that year; e.g. a hire on 15/8 checked on 1/3 returns 15/8 of
            ' last year.
            If System.DateTime.IsLeapYear(Now.Year - 1) Then
                MyUltimo = 0
            Else
                MyUltimo = 1
            End If
        Else
            MyUltimo = 0
        End If

        If MyUltimo = 1 Then
            MyStrFecha = MyDia - 1 & "/" & MyMes & "/" & CStr(Now.Year - 1)
        Else
            MyStrFecha = MyDia & "/" & MyMes & "/" & CStr(Now.Year - 1)
        End If

        MyDate20 = Date.ParseExact(MyStrFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        Return MyDate20

    End Function
End Class
