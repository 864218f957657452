' Routines that read and write entries of a concept collection keyed by short codes, using each
' entry's Total, Cap1 to Cap3, Capturado, Exento and Gravado, plus values from mTRABAJADOR and the
' shared gPARAMS02. Where a captured value is used, Cap1 is taken first, then Cap2, then Cap3.
' c_01A_DIVISAS_EXTRANJERAS_ needs the "65A" and "CHEQ" totals already set when it runs, and
' fnREGLAMENTO_IMPUESTOS adds into PGR1 to PGR3 rather than assigning them. Errors in the Try
' blocks are shown in a message box and not rethrown, so the calculation goes on with whatever was
' already written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.Entidades
Imports LORVAVEX.ESPIRIT.CALCULO.Interfases

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Copies incapacity and absence days into DINCAP and DAUS, then zeroes either CHEQ or TOTA
    ''' depending on how mTRABAJADOR is paid.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo


            ' The match ignores surrounding spaces and case, so " tarjeta" counts as TARJETA. Any
            ' other value, including an empty one, zeroes TOTA instead. A Nothing TipoPago throws
            ' on Trim and goes to the Catch.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or
                UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then 'EFECTIVO
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            ' The error is shown and not rethrown. Under Option Strict Off the function, with no
            ' As clause and no Return, gives Nothing either way.
            System.Windows.Forms.MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives 01A, then 61 from half of 01A, then 50 from 61. Example: 01A Cap1 = 100, TipoCambio
    ''' = 20 and 65A = 150 give 01A = 2000 and half = 1000, then 61 = 850 and 50 = 850 minus CHEQ.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim MAXDAY As Integer
                        MAXDAY = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                        Dim Quincena As Double = mCONCEPTOS("50").Total
                        Dim Auxxxx As Double

                        ' Nothing runs unless 01A has some capture. With only Cap2 set, the block
                        ' runs, 01A Total is left unchanged and the half stays 0.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                Auxxxx = .Item("01A").Total / 2 'P.Q 2 
                            Else
                                If .Item("01A").Cap3 <> 0 Then
                                    .Item("01A").Total = .Item("01A").Cap3
                                    Auxxxx = .Item("01A").Total / 2 'P.Q 2 
                                End If
                            End If

                            ' A captured 61 value wins over the derived one, checked in Cap1,
                            ' Cap2, Cap3 order.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            Else
                                If .Item("61").Cap2 <> 0 Then
                                    .Item("61").Total = .Item("61").Cap2
                                Else
                                    If .Item("61").Cap3 <> 0 Then
                                        .Item("61").Total = .Item("61").Cap3
                                    Else
                                        ' With no capture, 61 is half of 01A minus the 65A total,
                                        ' so 65A must already be calculated.
                                        .Item("61").Total = Auxxxx - mCONCEPTOS("65A").Total
                                        ' Storing the result in Cap1 and marking it captured makes
                                        ' later calls take the Cap1 branch and keep this figure.
                                        .Item("61").Cap1 = .Item("61").Total
                                        .Item("61").Capturado = True
                                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                                    End If
                                End If
                            End If

                            If .Item("50").Cap1 <> 0 Then
                                ' Cap1 keeps the amount before CHEQ, and each pass subtracts
                                ' CHEQ from it into Total.
                                .Item("50").Total = .Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            Else
                                If .Item("50").Cap2 <> 0 Then
                                    .Item("50").Total = .Item("50").Cap2
                                Else
                                    If .Item("50").Cap3 <> 0 Then
                                        .Item("50").Total = .Item("50").Cap3
                                    Else
                                        ' 50 falls back to 61's total, stored in Cap1 so later
                                        ' passes subtract CHEQ from the same base rather than from
                                        ' an already reduced Total.
                                        .Item("50").Cap1 = .Item("61").Total
                                        .Item("50").Total = .Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                                        .Item("50").Capturado = True
                                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                                    End If
                                End If
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' InStr returns a 1-based position or 0, so any nonzero position counts as true. A
                ' key found anywhere inside the ConceptosIETU text also counts.
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#Region "FUNCIONES PRIVADAS"
    'APLICACION DE PERCEPCIONES
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                    ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            ' Only "P" concepts whose Total is still 0 are touched, so totals set by earlier
            ' routines such as c_01A_DIVISAS_EXTRANJERAS_ are left as they are.
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    End If
                    ' Exento and Gravado are reset even when the concept is not captured. In that
                    ' case Total stays 0, so Gravado is 0 as well.
                    mCONCEPTO.Exento = 0
                    ' ClaseCon is compared exactly, without trimming or case folding, unlike
                    ' TipoConcepto above.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept into PGR1, PGR2 or PGR3, chosen by
    ''' the character code in Reglamento. Example: Total 1000 and Exento 300 with Reglamento "V" add
    ''' 700 to PGR2. Other codes change nothing. The add is cumulative, so calling it twice for a
    ''' concept counts that concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                Dim res As CLS_CONCEPTO
                Select Case mCONCEPTO.Reglamento
                    Case Asc("P")
                        res = .Item("PGR1")
                        res.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case Asc("V")
                        res = .Item("PGR2")
                        res.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case Asc("O")
                        res = .Item("PGR3")
                        res.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub

    'APLICACION DE SALDOS Y DEDUCCIONES
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                    ByVal AplicaSaldos As Boolean, _
                    ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            ' Unlike the percepciones pass, "D" concepts are processed whatever their current
            ' Total, so a captured value always replaces it.
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' Concepts that are not captured are only recalculated through
                        ' fnCALCULaSALDoCONCEPTo when balances are requested and the concept keeps
                        ' a balance. Otherwise their Total is left unchanged.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions are never split into exempt and taxed parts, so both are forced
                    ' to 0.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if DateDiff reports it positive days in the
    ''' past, otherwise the previous year's. For a February 29 FechaIngreso, the year used is
    ''' checked for a leap year and day 28 is used when it is not one.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        '*ultimo aniversario
        Dim mes As Int32 = FechaIngreso.Month
        Dim dia As Int32 = FechaIngreso.Day
        Dim AnoBisiesto As Integer
        If mes = 2 And dia = 29 Then
            If System.DateTime.IsLeapYear(System.DateTime.Now.Year) = False Then
                AnoBisiesto = 1
            Else
                AnoBisiesto = 0
            End If
        Else
            AnoBisiesto = 0
        End If

        Dim SFecha As String
        ' AnoBisiesto is an Integer flag, read as True when it is nonzero.
        If AnoBisiesto Then
            SFecha = (dia - 1) & "/" & mes & "/" & Date.Now.Year.ToString
        Else
            SFecha = dia & "/" & mes & "/" & Date.Now.Year.ToString
        End If

        ' The day/month/year string is parsed with the current culture, so it relies on a
        ' day-first date format. A parse failure is not caught here and reaches the caller.
        Dim FECHAaniversario As Date = Convert.ToDateTime(SFecha)
        Dim auxiliar As Integer
        auxiliar = DateDiff(DateInterval.Day, FECHAaniversario, Date.Now())

        If auxiliar > 0 Then
            Return FECHAaniversario
        Else
            Dim ANIOS As Integer
            ' The leap check is repeated for the previous year, because that year's February may
            ' differ from the current one.
            If mes = 2 And dia = 29 Then
                If System.DateTime.IsLeapYear(Date.Now().Year - 1) = False Then
                    ANIOS = 1
                Else
                    ANIOS = 0
                End If
            Else
                ANIOS = 0
            End If

            If ANIOS Then
                SFecha = (dia - 1) & "/" & mes & "/" & (Date.Now.Year - 1)
            Else
                SFecha = dia & "/" & mes & "/" & (Date.Now.Year - 1)
            End If

            Return Convert.ToDateTime(SFecha)
        End If
    End Function
#End Region
End Class
