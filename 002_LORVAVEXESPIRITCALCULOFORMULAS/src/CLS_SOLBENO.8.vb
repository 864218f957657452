' Payroll formulas for one worker and one period: each public c_ method reads concept totals by
' key from the concept collection, combines them with worker, period and global parameter values,
' and writes the result into other keyed concepts. The methods share state only through that
' collection, so order matters: c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must run before
' c_CHEQ_NOMINA_ELECTRONICA2_, which reads PERC and DEDU. The protected helpers fill in captured
' totals and taxable and exempt parts before the totals are summed. Every method except
' fnUltimoAniversario catches its own exceptions and shows a message box, so a failure can leave
' some totals already reset or partly accumulated.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.CALCULO

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim SAR As Double
                        Dim lDIAS As Integer
                        ' Days in the calendar month of the period's start date; only a 31-day
                        ' month can earn the extra confidence-pay day.
                        Dim lDIASDELMESBIMESTRE As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim lPAGOCONFIANZA As Integer = 0
                        ' VB's And evaluates every operand. The extra day needs all of these: a
                        ' 31-day month, a period category starting with Q, the period's month-end
                        ' flag, a worker type starting with C, and the global PagoConfianza
                        ' switch.
                        If lDIASDELMESBIMESTRE = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            lPAGOCONFIANZA = 1
                        End If
                        ' The DAUS total is stored in an Integer, so a fractional total is rounded
                        ' to the nearest whole number (ties go to even) before it is subtracted.
                        lDIAS = mCONCEPTOS("DAUS").Total
                        ' For example, SueldoIntegrado 500, 15 period days, the extra day and 2
                        ' DAUS days give 500 × 14 × 0.02 = 140.
                        SAR = (mTRABAJADOR.SueldoIntegrado * (.Dias + lPAGOCONFIANZA - lDIAS)) * (2 / 100)
                        mCONCEPTOS("SAR").Total = SAR
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim oDataRow As DataRow()
                Dim PagosExtemporaneos As Integer
                Dim PAGOEXT As Double

                Dim claveCategoria As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0) 'Semanal
                Dim antiguedad As Integer

                ' Completed years at the period end plus one, so a December hire with a period
                ' ending the next January gives 1.
                antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Single quotes in the worker type are doubled so the DataTable filter stays
                ' valid. The seniority is compared as a quoted value against the integration
                ' table's antiguedad column.
                oDataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
                If oDataRow.Length > 0 Then
                    ' Only the first matching row is used; its vacation days and premium
                    ' percentage drive the provision.
                    PagosExtemporaneos = CInt(oDataRow(0)("dias_vacaciones"))
                    Dim PorcentajePrima As Double = CDbl(oDataRow(0)("porcentaje_prima"))
                    ' The provision is vacation days / 365 × (DNOM + SEPD + DPEND totals) ×
                    ' SueldoDiario × premium %. For example, 12 days, 15 counted days, a daily
                    ' wage of 300 and 25% give 12/365 × 15 × 300 × 0.25 ≈ 36.99.
                    PAGOEXT = ((PagosExtemporaneos / 365) * (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (PorcentajePrima / 100)
                End If
                ' With no matching row, PAGOEXT keeps its default of 0, so PROPV is still
                ' overwritten, with zero.
                .Item("PROPV").Total = PAGOEXT

            End With

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oCONCEPTO As CLS_CONCEPTO
            Dim ClaveB As String

            ' The three accumulators are cleared first so running the formula again does not add
            ' onto earlier results.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each oCONCEPTO In mCONCEPTOS
                With oCONCEPTO
                    ClaveB = "," & .Clave.Trim & ","
                    ' The key is matched between commas in the list wrapped in commas and without
                    ' blanks, so only a whole key counts.
                    ' With a factor of 0.02, a total of 1000 adds 20 to 2%SN and 1000 to B2%N.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", ClaveB) And .TipoConcepto.Trim = "P" And .Total <> 0 And .Totaliza Then

                        mCONCEPTOS("2%SN").Total += .Total * gPARAMS02._2PorcientoSobreNomina
                        mCONCEPTOS("B2%N").Total += .Total

                    End If

                    ' Here the key must equal one comma-separated entry of the list, for any
                    ' concept type, zero totals included.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", ClaveB) <> 0 Then
                        mCONCEPTOS("BIETU").Total += .Total
                    End If
                End With
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the period's perception total (PERC) and the non-taxed adjustment total (NOGR) by
    ''' scanning every concept in the collection.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oCONCEPTO As CLS_CONCEPTO

            ' Both accumulators are reset before the scan, for the same reason as in the 2%
            ' formula.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each oCONCEPTO In mCONCEPTOS
                With oCONCEPTO
                    'Totaliza Percepciones
                    If .TipoConcepto.Trim = "P" And .Totaliza Then
                        ' PERC counts only perceptions flagged Totaliza.
                        mCONCEPTOS("PERC").Total += .Total
                    End If

                    'Totaliza No Gravado 
                    If .TipoConcepto.Trim = "P" And .ClaseCon.Trim = "AJUSTE" Then
                        ' NOGR takes every perception of class AJUSTE whether or not it is flagged
                        ' Totaliza, so an adjustment can land in both totals.
                        mCONCEPTOS("NOGR").Total += .Total
                    End If
                End With
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oCONCEPTO As CLS_CONCEPTO

            ' DEDU is cleared and then rebuilt from deductions flagged Totaliza only.
            mCONCEPTOS("DEDU").Total = 0

            For Each oCONCEPTO In mCONCEPTOS
                With oCONCEPTO
                    'Totaliza Deducciones
                    If .TipoConcepto.Trim = "D" And .Totaliza Then
                        mCONCEPTOS("DEDU").Total += .Total
                    End If
                End With
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Turns PERC minus DEDU into the net payment and records any shortfall as an overdraft
    ''' (SGIRO). Because it reads both totals, it must run after they have been computed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim Neto As Double
                        Dim xIdSG As Integer

                        ' Neto is taken before SGIRO is set; the amount written to the payment
                        ' field below is PERC-DEDU, and 0 when that is negative.
                        Neto = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total

                        'Agrego el sobregiro
                        If Not mCONCEPTOS("DEDU").Total = 0 Then
                            ' The overdraft record is created only when there are deductions.
                            ' Inside the innermost With, .SecuenciaActual and .Clave belong to the
                            ' period, not the worker.
                            xIdSG = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, Neto, .Clave.Trim)

                            If Neto < 0 Then
                                ' With PERC 800 and DEDU 1000, Neto is -200, SGIRO becomes 200 and
                                ' the payment field gets 0.
                                Dim DIF As Double = Neto * (-1)
                                mCONCEPTOS("SGIRO").Total = DIF
                            Else
                                ' A non-negative net clears any earlier overdraft amount.
                                mCONCEPTOS("SGIRO").Total = 0
                            End If
                        End If
                        ' A captured SGIRO always wins with its Cap1 value, even when DEDU is 0
                        ' and the block above was skipped.
                        If mCONCEPTOS("SGIRO").Capturado Then mCONCEPTOS("SGIRO").Total = mCONCEPTOS("SGIRO").Cap1
                        If Neto < 0 Then Neto = 0
                        ' All three payment fields are cleared so that only the one matching the
                        ' pay type holds the net. A pay type other than TARJETA, CHEQUE or
                        ' EFECTIVO (compared ignoring case) leaves all three at 0.
                        mCONCEPTOS("CHEQ").Total = 0
                        mCONCEPTOS("TOTA").Total = 0
                        mCONCEPTOS("TARJ").Total = 0
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS("TARJ").Total = Neto
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS("CHEQ").Total = Neto
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS("TOTA").Total = Neto
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For a worker who is not calculated because of incapacity, only clears the three payment
    ''' fields. PERC, DEDU and SGIRO are left as they are.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the taxable part of one concept (Total − Exento) to a bucket chosen by its Reglamento.
    ''' For example, Total 1000, Exento 300 and Reglamento 86 add 700 to PGR2; any other Reglamento
    ''' adds nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal Operacion As String)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            For Each oCONCEPTO In mCONCEPTOS
                'Conceptos del tipo percepción
                If oCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And oCONCEPTO.Total = 0 Then
                    ' A captured concept takes the first nonzero of Cap1, Cap2, Cap3, in that
                    ' order; if all are zero it stays at 0.
                    If oCONCEPTO.Capturado Then
                        If Not oCONCEPTO.Cap1 = 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf Not oCONCEPTO.Cap2 = 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf Not oCONCEPTO.Cap3 = 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            oCONCEPTO.Total = 0
                        End If
                    End If
                    oCONCEPTO.Exento = 0
                    ' Exento is reset and the whole total is treated as taxable only when ClaseCon
                    ' is exactly "NORMAL". The comparison does not trim and is case-sensitive, so
                    ' any other class gets Gravado 0.
                    oCONCEPTO.Gravado = IIf(oCONCEPTO.ClaseCon = "NORMAL", oCONCEPTO.Total, 0)

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal AplicaSaldos As Boolean, _
                                        ByVal Operacion As String)


        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            For Each oCONCEPTO In mCONCEPTOS
                'Conceptos del tipo deducción
                If oCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If oCONCEPTO.Capturado Then
                        If Not oCONCEPTO.Cap1 = 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf Not oCONCEPTO.Cap2 = 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf Not oCONCEPTO.Cap3 = 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            oCONCEPTO.Total = 0
                        End If
                    Else
                        ' Balance-driven deductions are recalculated only when they were not
                        ' captured, balances are being applied, and the concept manages a balance.
                        If AplicaSaldos Then
                            If oCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry taxable or exempt amounts, so both are reset each
                    ' time.
                    oCONCEPTO.Exento = 0
                    oCONCEPTO.Gravado = 0

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the worker's most recent hiring anniversary on or before today's date, taken from
    ''' the system clock.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mes As Integer = FechaIngreso.Month
        Dim dias As Integer = FechaIngreso.Day
        Dim Diferencia As Integer
        Dim strFecha As String
        Dim mFecha As Date
        'Verifica si es año bisiesto{ como trabajador nace el 29/02/1990, y el año actual no es bisiesto,
        'por default obtiene el ultimo 28/02/2012 de modo que se trata de forzar el dia 29}
        If mes = 2 And dias = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                ' In a non-leap year a 29 February hire is moved to 28 February, because the 29th
                ' cannot be parsed.
                strFecha = CStr(dias - 1) & "/" & mes & "/" & Date.Now.Year.ToString
            Else
                strFecha = CStr(dias) & "/" & mes & "/" & Date.Now.Year.ToString
            End If
        Else
            strFecha = CStr(dias) & "/" & mes & "/" & Date.Now.Year.ToString
        End If
        ' The text is read as day/month/year whatever the current culture.
        ' Nothing here catches the exception, so it reaches the caller.
        mFecha = Date.ParseExact(strFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff by day counts day boundaries, so an anniversary falling today gives 0 and
        ' is returned as the last anniversary.
        Diferencia = DateDiff(DateInterval.Day, mFecha, Date.Now)
        ' A negative difference means this year's anniversary is still ahead. For example, a hire
        ' on 15/08 checked on 10/03 falls back to 15/08 of the previous year.
        If Diferencia >= 0 Then
            Return mFecha
        Else
            'Verifica si es año bisiesto
            If mes = 2 And dias = 29 Then
                ' The same 29 February adjustment is applied using the previous year's leap
                ' status.
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    strFecha = CStr(dias - 1) & "/" & mes & "/" & CStr(Date.Now.Year - 1)
                Else
                    strFecha = CStr(dias) & "/" & mes & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                strFecha = CStr(dias) & "/" & mes & "/" & CStr(Date.Now.Year - 1)
            End If
            ' This parse is outside any Try as well, so a parse failure reaches the caller.
            Return Date.ParseExact(strFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function
End Class
