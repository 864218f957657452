' Works out payroll concept totals for one worker and period, and finds a worker's most recent
' hiring anniversary. The concepts arrive as one keyed collection that every method reads and
' writes in place. Per-concept amounts are summed into summary entries such as "EXEN", "PGR1" to
' "PGR3", "2%SN" and "BIETU", with settings taken from the shared gPARAMS02. c_EXEN_DEDUCIBLE_
' splits the "EXEN" total, so c_EXEN_EXENTOS_NOMINA_ must run first. Each method catches its own
' exceptions and shows them in a message box, so a missing key ends that method and skips its
' remaining writes without stopping the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Adds up the Exento amounts into "EXEN". A concept counts if its trimmed type is "P" and its
    ''' total is not zero. Key "49" also counts, whatever its type or total. For example, two "P"
    ''' concepts exempt 200 and 300 plus "49" exempt 50 give 550. An empty collection gives 0.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTOTAL As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO


            For Each mCONCEPTO In mCONCEPTOS

                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or _
                   (mCONCEPTO.Clave.Trim = "49") Then
                    mTOTAL += mCONCEPTO.Exento
                End If

            Next

            ' The sum is written only after the loop, so if "EXEN" is missing the error is shown
            ' and nothing is stored.
            mCONCEPTOS.Item("EXEN").Total = mTOTAL

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits the "EXEN" total into a deductible part in "EXDED" and the rest in "EXNDE", using
    ''' FactorSubcidio as a percentage. When the factor is zero, neither entry is touched and each
    ''' keeps its earlier value.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                'FACTOR PARA FONACOT O SUBSIDIOS
                If gPARAMS02.FactorSubcidio <> 0 Then

                    ' For example, a factor of 30 gives 0.3, so an "EXEN" of 1000 becomes 300 in
                    ' "EXDED" and 700 in "EXNDE". The two parts always add back to "EXEN".
                    Dim mFACTOR As Double = gPARAMS02.FactorSubcidio / 100

                    Dim mDEDUCIBLE As Double = .Item("EXEN").Total * mFACTOR
                    Dim mNODEDUCIBLE As Double = .Item("EXEN").Total - mDEDUCIBLE

                    .Item("EXDED").Total = mDEDUCIBLE
                    .Item("EXNDE").Total = mNODEDUCIBLE

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Groups the Gravado amounts by Reglamento: 80 goes to "PGR1", 86 to "PGR2" and 79 to "PGR3".
    ''' Other values are ignored. The three totals are overwritten, not added to, so calling the
    ''' method again gives the same result.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mPGR1 As Double = 0
            Dim mPGR2 As Double = 0
            Dim mPGR3 As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS

                Select Case mCONCEPTO.Reglamento

                    Case 80
                        mPGR1 = mPGR1 + mCONCEPTO.Gravado

                    Case 86
                        mPGR2 = mPGR2 + mCONCEPTO.Gravado

                    Case 79
                        mPGR3 = mPGR3 + mCONCEPTO.Gravado

                End Select

            Next

            mCONCEPTOS.Item("PGR1").Total = mPGR1
            mCONCEPTOS.Item("PGR2").Total = mPGR2
            mCONCEPTOS.Item("PGR3").Total = mPGR3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Builds the "2%SN" amount and its base "B2%N" from the concepts listed in Conceptos2pSn, and
    ''' the "BIETU" base from the concepts listed in ConceptosIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCADENA As String

            With mCONCEPTOS

                ' These totals are reset first because the loop only adds to them, so a second run
                ' would otherwise double them.
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0

                Dim mCONCEPTO As CLS_CONCEPTO
                For Each mCONCEPTO In mCONCEPTOS

                    ' The key wrapped in commas is searched for in Conceptos2pSn, also wrapped in
                    ' commas with its blanks removed, so only a whole key matches.
                    mCADENA = "," & mCONCEPTO.Clave.Trim & ","

                    ' A listed concept counts only if its trimmed type is exactly "P", its total
                    ' is not zero and Totaliza is set. For example, a list of "01, 02,10" becomes
                    ' ",01,02,10,". Key "1" then finds no match, but key "10" does. A total of
                    ' 5000 with a factor of 0.02 adds 100 to "2%SN" and 5000 to "B2%N".
                    If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", mCADENA)) And (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0) And (mCONCEPTO.Totaliza) Then
                        .Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += mCONCEPTO.Total
                    End If

                    ' Only a whole key of ConceptosIETU matches.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", mCADENA) Then
                        ' Unlike the 2% case, the type, a zero total and Totaliza are not checked,
                        ' so any listed concept adds its total.
                        .Item("BIETU").Total += mCONCEPTO.Total
                    End If

                Next

            End With

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into their concepts. It then
    ''' zeroes one payment entry, chosen by the way the worker is paid.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                '----------------------------------------------------------------------------------------------------------------
                'para trabajadores incapacitados vaciar el deposito de no calcularse primas y datos de imss
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                ' The payment type is trimmed and upper-cased, so "tarjeta " also matches. "CHEQ"
                ' is zeroed for card or cheque payments, and "TOTA" is zeroed for any other value.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only does work when "01A" has a value in any of its three capture fields. In that case it
    ''' derives "01A", then "61" from "01A", then "50" from "61". That order is required, because
    ''' each step reads the total set by the step before it.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim mDIASMES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim mNETO01DIASTRAB As Double = .Item("50").Total
                Dim mTOTAL As Double

                If (.Item("01A").Cap1 <> 0) Or (.Item("01A").Cap2 <> 0) Or (.Item("01A").Cap3 <> 0) Then
                    ' Cap1 takes priority and is converted with TipoCambio, and half of the result
                    ' is kept for "61". For example, Cap1 100 and a rate of 20 give 2000, and 1000
                    ' is kept. If only Cap2 is set, "01A" keeps its total and the kept half stays
                    ' 0.
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        mTOTAL = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        mTOTAL = .Item("01A").Total / 2
                    End If

                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' With no capture on "61", it becomes the kept half minus "65A", for
                        ' example 1000 - 150 = 850. It is then stored as a capture in Cap1 and
                        ' recorded as an incident under the worker's key.
                        .Item("61").Total = mTOTAL - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    If .Item("50").Cap1 <> 0 Then
                        ' A Cap1 on "50" is reduced by "CHEQ". Cap2 or Cap3 are used as they are.
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True

                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' With no capture, "50" starts from the "61" total just set, for example
                        ' 850 with "CHEQ" 300 gives 550. It is marked captured and recorded as an
                        ' incident like Cap1.
                        .Item("50").Cap1 = .Item("61").Total
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True

                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                    With mCONCEPTOS
                    End With
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Acts only on perception concepts ("P", any case) whose total is still zero. A captured
    ''' concept takes its first non-zero capture field as its total. Every such concept then gets
    ''' zero exempt and a taxable amount equal to its total. The other parameters are not read.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            ' With all three capture fields zero, the total stays 0, so Gravado
                            ' below is also 0.
                            mCONCEPTO.Total = 0
                        End If
                    End If

                    mCONCEPTO.Exento = 0
                    ' The comparison is case-sensitive and untrimmed, so any ClaseCon other than
                    ' exactly "NORMAL" leaves nothing taxable.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub


    'POR AHORA NO SE USA ESTE POR CAMBIO ADHOC EN LA OPERACION DE IMPUESTO ES EN EL MODULO DE CALCULO EN MODULE_CALCULO REVISAR
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Adds the taxable part, Total minus Exento, to the matching "PGR" entry. For example,
            ' 1000 with 250 exempt adds 750. Unlike c_PGR1_PERCEPCION_GRAVADA_, it adds to the
            ' current value instead of replacing it.
            Select Case mCONCEPTO.Reglamento

                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select


        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' For every deduction concept ("D", any case), a captured one takes its first non-zero capture
    ''' field as its total. An uncaptured one keeps its total unless AplicaSaldos is set and the
    ''' concept tracks a balance. In that case fnCALCULaSALDoCONCEPTo recomputes it, using the
    ''' balances and Operacion. Exento and Gravado are then zeroed for every deduction.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, _
                                             ByVal Operacion As String)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS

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
                            ' CALCULO EL SALDO SI ES QUE CAMBIO.
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If

                    End If

                    ' PARA LAS DEDUCCIONES TODOS LOS CAMPOS NO VAN
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Returns this year's anniversary of the hire date if it has already passed, otherwise last
    ''' year's. For example, a hire on day 15 of month 3 returns that day of this year when today is
    ''' in month 6. When today is in month 2, it returns that day of last year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime

        Dim fechaAniversario As String
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day

        If mes = 2 And dia = 29 AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year) Then
            'Si su dia de aniversario es 29 de Febrero y estamos en un año que no es biciesto asume que cumple el 28
            fechaAniversario = (dia - 1) & "/" & mes & "/" & DateTime.Now.Year.ToString()
        Else
            fechaAniversario = dia & "/" & mes & "/" & DateTime.Now.Year.ToString()
        End If

        ' The string is always parsed as day/month/year, whatever the current culture. For a hire
        ' date of 29/2, a non-leap current year gives 28/2 of this year.
        Dim ultAniversario As DateTime = DateTime.ParseExact(fechaAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' The difference counts whole days from the anniversary to now. Only a positive count
        ' accepts this year's date, and anything else falls back to last year.
        Dim dif As Integer = DateDiff(DateInterval.Day, ultAniversario, DateTime.Now)
        If dif > 0 Then

            'Ya pasó el aniversario
            Return ultAniversario
        Else
            'Todavia no pasa el aniversario

            If mes = 2 And dia = 29 AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                'Si su dia de aniversario es 29 de Febrero y el año anterior no es biciesto asume que cumple el 28
                fechaAniversario = (dia - 1) & "/" & mes & "/" & (DateTime.Now.Year - 1)
            Else
                ' The previous-year date gets the same 29 February check against that year, so the
                ' parse below cannot fail on a missing leap day.
                fechaAniversario = dia & "/" & mes & "/" & (DateTime.Now.Year - 1)
            End If

            Return DateTime.ParseExact(fechaAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        End If

    End Function

End Class
End Namespace
