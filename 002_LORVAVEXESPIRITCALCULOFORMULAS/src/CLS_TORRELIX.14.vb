' Payroll calculation routines for one worker and period work on a shared concept collection keyed
' by code strings, reading the captured amounts Cap1, Cap2 and Cap3 and writing Total, Exento and
' Gravado. Where a capture decides a total, Cap1 wins over Cap2, which wins over Cap3. Several
' routines depend on totals that earlier steps have already set, such as 65A and CHEQ. Each
' routine except the anniversary helper catches its own exceptions, shows the routine name and
' message in a message box and returns, so changes made before the failure remain. A separate
' helper finds the most recent anniversary of a hire date.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES


Partial Public Class CLS_TORRELIX
    Implements I_FORMULARIO

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' A missing key such as DINCAP or DAUS throws, and the message box reports it.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' The pay type is trimmed and upper-cased, so "tarjeta " matches, and TARJETA or
            ' CHEQUE zero CHEQ while any other type zeroes TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim Sueldo As Double = .Item("50").Total
                        Dim RealSue As Double
                        ' The block runs only when 01A has at least one capture, so a worker
                        ' without one keeps 61 and 50 unchanged.
                        If .Item("01A").Cap1 <> 0 Or _
                        .Item("01A").Cap2 <> 0 Or _
                        .Item("01A").Cap3 <> 0 Then
                            ' Cap1 is converted with the global exchange rate and Cap3 is taken as
                            ' is. For example, Cap1 = 100 at rate 20 gives Total 2000 and RealSue
                            ' 1000. With only Cap2 set, Total is left as it was and RealSue stays
                            ' 0.
                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                RealSue = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                RealSue = .Item("01A").Total / 2
                            End If
                            ' 61 must be settled before 50, because the fallback for 50 is derived
                            ' from it.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' RealSue minus the 65A total, for example 1000 − 150 = 850, is
                                ' written back as Cap1 and recorded as an incidence, so later
                                ' passes find it as a capture.
                                .Item("61").Total = RealSue - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            ' A Cap1 on 50 is recorded as an incidence, but Cap2 or Cap3 only set
                            ' the total.
                            If .Item("50").Cap1 <> 0 Then
                                .Item("50").Total = .Item("50").Cap1
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' The fallback is 61 minus the CHEQ total, for example 850 − 200 =
                                ' 650, so CHEQ must already hold its amount.
                                .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                                .Item("50").Total = .Item("50").Cap1
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Only perceptions whose Total is still 0 are touched, so totals set by earlier
                ' formulas are kept.
                If ((mCONCEPTO.TipoConcepto.Trim.ToUpper = "P") And (mCONCEPTO.Total = 0)) Then
                    ' A perception that is not captured keeps its zero total but still gets Exento
                    ' and Gravado reset below.
                    If mCONCEPTO.Capturado = True Then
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
                    ' The "NORMAL" comparison is exact and case-sensitive, and any other class
                    ' leaves the amount untaxed.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only rule codes 80, 86 and 79 feed PGR1, PGR2 and PGR3, and any other code adds
            ' nothing.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    With mCONCEPTOS.Item("PGR1")
                        ' The taxable part is added rather than assigned, for example Total 500
                        ' and Exento 200 add 300. Calling this twice for the same concept
                        ' therefore counts it twice unless the PGR totals are reset first.
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case 86
                    With mCONCEPTOS.Item("PGR2")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case 79
                    With mCONCEPTOS.Item("PGR3")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
            End Select
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Unlike perceptions, deductions are processed whatever their current Total, so a
                ' capture overwrites an earlier computed amount.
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
                        ' Balance handling applies only to uncaptured deductions, and only when
                        ' the caller asks for it and the concept keeps a balance.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions are never taxable, so both parts are cleared after the total is
                    ' set.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub


    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        ' A February 29 hire date falls back to February 28 in a non-leap current year, because
        ' that day does not exist and the parse would fail.
        Dim feb29_no_bisiesto As Integer = If(mes = 2 And dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year), 1, 0)
        Dim anio_almacenado As Date
        Dim aniversario_anio_actual As String
        Dim dias_faltantesA As Integer
        If feb29_no_bisiesto Then
            aniversario_anio_actual = CStr(dia - 1) & "/" & CStr(mes) & "/" & Date.Now.Year.ToString
        Else
            aniversario_anio_actual = CStr(dia) & "/" & CStr(mes) & "/" & Date.Now.Year.ToString
        End If

        ' The string is day/month/year and is parsed with that exact format.
        anio_almacenado = DateTime.ParseExact(aniversario_anio_actual, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)

        ' The count is the number of day boundaries from this year's anniversary to now. An
        ' anniversary 87 days ago gives 87, while one still ahead, or today, gives 0 or less.
        dias_faltantesA = CInt(DateDiff(DateInterval.Day, anio_almacenado, Date.Now))
        ' Only an anniversary strictly before today counts as this year's, so on the anniversary
        ' itself the previous year's date is returned.
        If dias_faltantesA > 0 Then
            Return anio_almacenado
        Else
            ' The same February 29 fallback is checked against the previous year, since that is
            ' the year being built.
            Dim feb29_bisiesto As Integer = If(mes = 2 And dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year - 1), 1, 0)
            If feb29_bisiesto Then
                aniversario_anio_actual = CStr(dia - 1) & "/" & CStr(mes) & "/" & CStr(Date.Now.Year - 1)
            Else
                aniversario_anio_actual = CStr(dia) & "/" & CStr(mes) & "/" & CStr(Date.Now.Year - 1)
            End If
            Return DateTime.ParseExact(aniversario_anio_actual, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
