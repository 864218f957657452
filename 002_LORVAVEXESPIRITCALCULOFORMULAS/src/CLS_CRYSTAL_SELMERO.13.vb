' Fills in per-worker concept totals in a collection keyed by short codes, and works out a
' hire-date anniversary. Each concept has three captured slots (Cap1, Cap2, Cap3), read in that
' order, and the first nonzero one becomes its Total. The c_ functions set particular concepts
' from worker data, the exchange rate in gPARAMS02 and other concepts' totals. The fn routines
' sweep the whole collection, setting Total, Exento and Gravado for "P" and "D" concepts and
' adding taxable amounts into the PGR buckets. Every routine except fnUltimoAniversario catches
' its own exceptions, shows a message box and returns, which can leave the collection partly
' updated.
#Region "IMPORTACIONES"

Imports System
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows.Forms

#End Region

Partial Public Class [CLS_CRYSTAL_SELMERO]
    Implements I_FORMULARIO

#Region "CALCULABLES"

    ''' <summary>
    ''' Copies the worker's incapacity and absence day counts into DINCAP and DAUS, then zeroes
    ''' either CHEQ or TOTA depending on payment type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' The payment type is trimmed and upper-cased before comparing, so " tarjeta " also
            ' selects the CHEQ branch; any other value, including an empty one, zeroes TOTA
            ' instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out 01A, then derives 61 from half of 01A and 50 from 61, each time only when the
    ''' target has no captured slot of its own.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim dDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        Dim CampoTC As Double = .Item("50").Total

                        ' Any captured slot of 01A enters this block and sets the 01A total and
                        ' TotalAguinaldo.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                            Dim TotalAguinaldo As Double = 0

                            ' Cap1 is converted with the exchange rate, while Cap2 and Cap3 are taken as is.
                            ' Half of the resulting 01A total becomes the default for 61. Example:
                            ' Cap1 1000 at rate 20 gives 01A = 20000 and TotalAguinaldo = 10000;
                            ' with 65A at 1500, concept 61 becomes 8500.
                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            ElseIf .Item("01A").Cap2 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                            End If
                            TotalAguinaldo = .Item("01A").Total / 2

                            ' A captured 61 wins in slot order. The computed default is written
                            ' back into Cap1, marked Capturado and recorded with InsertIncidencia,
                            ' so later passes treat it as a capture.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                .Item("61").Total = TotalAguinaldo - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                            ' This block must run after 61 is settled, because its default is
                            ' built from the 61 total. When Cap1 is set, CHEQ is subtracted from
                            ' Cap1 itself before Cap1 becomes the total.
                            If .Item("50").Cap1 <> 0 Then
                                .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Total = .Item("50").Cap1
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' Continuing the example above: 61 at 8500 and CHEQ at 3000 give
                                ' Cap1 and Total of 50 = 5500, which is then recorded as a
                                ' capture.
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
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Walks every concept and checks whether its trimmed key occurs in gPARAMS02.ConceptosIETU.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            For Each cCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                With cCONCEPTO
                    ' InStr returns a position, and any nonzero position counts as true, so a key
                    ' that appears anywhere inside the parameter string matches, including inside
                    ' a longer key.
                    If InStr(gPARAMS02.ConceptosIETU, .Clave.Trim) Then


                    End If
                End With
            Next


        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CALCULOS INTERNOS"

    ''' <summary>
    ''' Resolves perception concepts that still have a zero total, so totals already set by the c_
    ''' functions are left untouched.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal Operacion As String)

        Try

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                With mCONCEPTO

                    ' Only "P" concepts with Total exactly 0 are processed; a non-captured one
                    ' keeps Total 0.
                    If .TipoConcepto.Trim.ToUpper = "P" _
                    And .Total = 0 Then

                        If .Capturado Then

                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If

                        End If

                        .Exento = 0
                        ' Exento is always reset to 0 here, so for a "NORMAL" concept the whole
                        ' total counts as taxable. The ClaseCon comparison is exact and
                        ' case-sensitive, and every other class gets Gravado 0.
                        .Gravado = IIf(.ClaseCon = "NORMAL", .Total, 0)

                    End If

                End With
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to PGR1, PGR2 or PGR3 for
    ''' reglamento 80, 86 or 79; any other value adds nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Select Case mCONCEPTO.Reglamento
                Case 80
                    With mCONCEPTOS.Item("PGR1")
                        ' The bucket accumulates, so calling this twice for the same concept
                        ' counts it twice. Example: Total 1200 with Exento 200 under reglamento 80
                        ' adds 1000 to PGR1.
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
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves every "D" concept. Unlike perceptions, a captured deduction overwrites its Total
    ''' even when it is already nonzero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal AplicaSaldos As Boolean, _
                                   ByVal Operacion As String)


        Try

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                With mCONCEPTO

                    If .TipoConcepto.Trim.ToUpper = "D" Then

                        ' A captured concept with all three slots at 0 ends with Total 0, and no
                        ' balance handling runs for it.
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            'SI APLICA SALDOS
                            If AplicaSaldos Then

                                'SALDOS
                                If .IsManejaSaldo Then
                                    ' Balance handling runs only for non-captured concepts that
                                    ' manage a balance, and only when AplicaSaldos is set; it is
                                    ' delegated along with the Operacion string.
                                    fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                                End If

                            End If
                        End If

                        ' Deductions never carry taxable or exempt amounts, whichever branch set
                        ' the total.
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
    ''' Returns the most recent anniversary of FechaIngreso that is strictly before now: this year's
    ''' date if it has passed, otherwise last year's.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        Dim esAniversario As Integer
        Dim Fecha As String
        Dim FechaConvert As Date
        Dim Dias As Integer

        ' esAniversario = 1 means month 2, day 29 falls in a non-leap target year, so the day is
        ' moved back to 28 to give a date that can be parsed.
        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) Then
                esAniversario = 0
            Else
                esAniversario = 1
            End If
        Else
            esAniversario = 0
        End If

        If esAniversario Then
            ' Arithmetic binds tighter than &, so Dia - 1 is computed before it is joined into the
            ' "d/M/yyyy" string.
            Fecha = Dia - 1 & "/" & Mes & "/" & Date.Now.Year.ToString()
        Else
            Fecha = Dia & "/" & Mes & "/" & Date.Now.Year.ToString()
        End If

        ' The invariant culture and exact pattern keep the parse independent of regional settings,
        ' since the string is always day/month/year.
        FechaConvert = DateTime.ParseExact(Fecha, "d/M/yyyy", CultureInfo.InvariantCulture)

        Dias = DateDiff(DateInterval.Day, FechaConvert, Date.Now)

        ' FechaConvert is at midnight and DateDiff counts day boundaries, so an anniversary
        ' falling today gives 0 and moves to the previous year.
        If Dias > 0 Then
            Return FechaConvert
        Else

            If Mes = 2 And Dia = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) Then
                    esAniversario = 0
                Else
                    esAniversario = 1
                End If
            Else
                esAniversario = 0
            End If

            If esAniversario Then
                ' The same leap-year check is repeated for the previous year, because its leap
                ' status can differ from the current year's.
                Fecha = Dia - 1 & "/" & Mes & "/" & Date.Now.Year - 1
            Else
                Fecha = Dia & "/" & Mes & "/" & Date.Now.Year - 1
            End If

            Return DateTime.ParseExact(Fecha, "d/M/yyyy", CultureInfo.InvariantCulture)

        End If

    End Function

#End Region

End Class
