' Computes payroll concepts for one worker and one period, working on a concept collection indexed
' by string keys. Each function sets a concept's Total, either from the captured values Cap1, Cap2
' and Cap3 or from a formula based on the worker, the period, lookup tables and the minimum
' salary. It then splits that Total into Exento and Gravado. Most functions also add an amount to
' a shared accumulator item ("PGR1", "PGR2", "PGR3" or "EXEN") with +=, so each function must run
' only once per collection. Some functions read totals that other concepts must already hold, such
' as "DIASF", "RETA", "DVIG", "DVAC" and "02", so call order matters.
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_FENDAZO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Concept "23" uses only Cap1, and only when Capturado is set; Cap2 and Cap3 are ignored. The
    ''' whole amount goes to "PGR1" and is fully taxed.
    ''' </summary>
    Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim iDIAS As Integer
                Dim dSALMIN As Double

                With mTRABAJADOR
                    With mPERIODO
                        ' The innermost With is mPERIODO, so .Categoria is read from the period,
                        ' not from the worker.
                        iDIAS = IIf(Mid$(.Categoria, 1, 1) = "S", 7, 15)

                        ' Reset first so that a concept that is not captured adds 0 to "PGR1"
                        ' instead of a Total left from an earlier calculation.
                        mCONCEPTOS.Item("23").Total = 0
                        If mCONCEPTOS.Item("23").Capturado = True Then
                            mCONCEPTOS.Item("23").Total = mCONCEPTOS.Item("23").Cap1
                        End If

                        ' Accumulated with +=, so calling this twice on the same collection counts
                        ' the concept twice in "PGR1".
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("23").Total
                    End With
                End With

                ' No exemption applies, so Gravado always equals Total.
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            ' Any exception, such as a key missing from the collection, is shown and swallowed.
            ' Steps after the failing line are skipped, so partial results remain in the
            ' collection.
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3; for example Cap1=0, Cap2=150, Cap3=200
    ''' gives 150. If all three are zero, Total is not touched and keeps whatever value it already
    ''' had, and that value is still added to "PGR1".
    ''' </summary>
    Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                ' The concept adds its full amount to "PGR1" on every call.
                .Item("PGR1").Total += .Item("24").Total

                ' Fully taxed, so Gravado equals Total.
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "24A" uses the same first-nonzero Cap1/Cap2/Cap3 rule, goes to "PGR1" and is fully
    ''' taxed. When all captures are zero, the previous Total is kept.
    ''' </summary>
    Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                .Item("PGR1").Total += .Item("24A").Total

                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "27" uses the same first-nonzero capture rule, with the full amount added to "PGR1"
    ''' and taxed.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "29" follows the same pattern: first nonzero capture, added to "PGR1", Exento 0.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo where Cap1 is a number of days multiplied by SueldoDiario, or Cap2 is a direct
    ''' amount. The exempt part is limited to 30 minimum salaries, less the exemption already used
    ''' this year according to mANUALES. Only the taxed excess goes to "PGR2". Overridable, so a
    ''' derived class can replace the formula.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        ' Cap1 is treated as days here; for example 15 days at SueldoDiario 400
                        ' gives 6000.
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' When the concept is not captured, Cap1 is still read as days. Its prior
                    ' value decides the amount, and 0 days gives 0.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' The annual exempt allowance is 30 minimum salaries minus the exempt aguinaldo
                ' already accumulated this year, floored at 0. Example: minimum salary 200 gives
                ' 6000; with 4500 already used, 1500 remains.
                Dim SalMin30 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                SalMin30 -= mANUALES.Item("EX30").AcumuladoAnual
                SalMin30 = IIf(SalMin30 < 0, 0, SalMin30)

                ' Continuing the example, a Total of 4000 exceeds 1500. EX30 and Exento become
                ' 1500, and Gravado and the "PGR2" increment become 2500.
                If .Item("30").Total > SalMin30 Then
                    .Item("EX30").Total = SalMin30
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total

                    .Item("30").Exento = SalMin30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When Total fits within the remaining allowance, all of it is exempt and 0 is
                    ' added to "PGR2".
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional aguinaldo for a terminated worker. When the concept is not captured, it earns
    ''' PrestacionAguinaldo days per 365 days worked, from January 1 of the termination year (or the
    ''' later hire date) through FechaBaja, less qualifying absences. Unlike p_30_AGUINALDO_, a
    ''' captured Cap1 here is an amount, not days. The exemption cap and the "PGR2" logic are the
    ''' same as in p_30_AGUINALDO_.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR

                        If mCONCEPTOS.Item("30").Capturado = True Then
                            If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                            ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                            Else
                                mCONCEPTOS.Item("30").Total = 0
                            End If
                        Else
                            ' The period starts on January 1 of the termination year. It moves to
                            ' the hire date when the worker joined that year.
                            Dim MiDia As Date = New Date(.FechaBaja.Year, 1, 1)
                            ' The comparison uses >=, so a hire date on January 1 gives the same
                            ' start date.
                            If .FechaIngreso >= CDate(MiDia) Then
                                MiDia = .FechaIngreso
                            End If
                            'Ausentismos 
                            Dim Faltas As Integer
                            ' If no absence table is returned, Faltas stays 0 and every calendar
                            ' day counts.
                            Dim dtAusent As DataTable = .GetAusentismos()
                            If dtAusent IsNot Nothing Then
                                ' This is a DataTable.Select expression with #MM/dd/yyyy# date
                                ' literals, so the dates are formatted month-first no matter the
                                ' culture. Both ends of the range are inclusive, and only absence
                                ' types F, P, X and S count.
                                Dim filtro As String = "(fecha_ausentismo>=#" & Format(MiDia, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                Dim rows() As DataRow = dtAusent.Select(filtro)
                                Faltas = rows.Length
                            End If

                            '2.Calcular Dias de Aguinaldo Prestacion              
                            Dim DiasTrab As Integer = DateDiff(DateInterval.Day, MiDia, .FechaBaja)
                            ' Absences are subtracted before the +1 that makes the range
                            ' inclusive. Example: January 1 to June 30 is a DateDiff of 180, minus
                            ' 2 absences gives 178, plus 1 gives 179 days.
                            DiasTrab -= Faltas
                            ' A termination date before the start date (hire after termination)
                            ' gives 0 days rather than a negative count.
                            If .FechaBaja >= MiDia Then
                                DiasTrab += 1
                            Else
                                DiasTrab = 0
                            End If

                            ' Continuing the example with PrestacionAguinaldo 15 and SueldoDiario
                            ' 400: 15/365 × 179 = 7.356 earned days and 7.356 × 400 = 2942.47.
                            Dim iFactor As Double = (.PrestacionAguinaldo / 365)
                            Dim iDias As Integer = DiasTrab
                            Dim iValor As Double = iFactor * iDias * .SueldoDiario

                            ' Cap1 is overwritten with the earned days, so the concept shows days
                            ' while Total holds the money.
                            mCONCEPTOS.Item("30").Cap1 = iFactor * iDias
                            mCONCEPTOS.Item("30").Total = iValor
                        End If

                        ' Same yearly cap as p_30_AGUINALDO_: 30 minimum salaries minus the exempt
                        ' amount already accumulated in mANUALES "EX30", never below 0.
                        Dim SalMin30 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                        SalMin30 -= mANUALES.Item("EX30").AcumuladoAnual
                        SalMin30 = IIf(SalMin30 < 0, 0, SalMin30)

                        If mCONCEPTOS.Item("30").Total > SalMin30 Then
                            mCONCEPTOS.Item("EX30").Total = SalMin30
                            mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                            mCONCEPTOS.Item("30").Exento = SalMin30
                            mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                        Else
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                            mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                            mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                            mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' The exception is shown and not rethrown, so the caller gets no sign that "30" was
            ' left incomplete.
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing payment. A captured concept takes the first nonzero of Cap1, Cap2 and Cap3,
    ''' or 0 if none. A concept that is not captured keeps its existing Total. The exemption is 15
    ''' minimum salaries per call, with no annual accumulation subtracted, and the taxed excess goes
    ''' to "PGR3".
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("31").Capturado = True Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If
                        ' Example: minimum salary 200 gives a limit of 3000. A Total of 5000 makes
                        ' EX31 and Exento 3000, and Gravado and the "PGR3" increment 2000.
                        Dim SalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If .Item("31").Total > SalMin Then
                            .Item("EX31").Total = SalMin
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total

                            .Item("31").Exento = SalMin
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            ' At or below the limit, everything is exempt and "PGR3" grows by 0.
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total

                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept "31A" uses the first nonzero capture, keeps its previous Total when all are zero,
    ''' adds to "PGR1" and is fully taxed.
    ''' </summary>
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "31B" follows the same first-nonzero rule, adds to "PGR1" and is fully taxed.
    ''' </summary>
    Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "32B" takes Cap1 or Cap2 only when captured; Cap3 is ignored. It adds to "PGR2"
    ''' instead of "PGR1" and gets no exemption.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If
                ' The amount is added even when the concept is not captured, so any existing Total
                ' is counted.
                .Item("PGR2").Total += .Item("32B").Total

                .Item("32B").Exento = 0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "34" uses only Cap1 when captured, otherwise it keeps its existing Total. It adds to
    ''' "PGR1" and is fully taxed.
    ''' </summary>
    Function p_34_BONO_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("34").Capturado = True Then
                    .Item("34").Total = .Item("34").Cap1
                End If
                .Item("PGR1").Total += .Item("34").Total

                .Item("34").Exento = 0
                .Item("34").Gravado = .Item("34").Total - .Item("34").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_34_BONO_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus. A captured concept uses the first nonzero of Cap1, Cap2 and Cap3.
    ''' Otherwise the amount comes from the worker's row in the extra-data table, and it is
    ''' cancelled when "DIASF" or "RETA" already has a positive Total. The bonus is fully taxed and
    ''' is not added to any accumulator.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR

                With mCONCEPTOS.Item("40")


                    If .Capturado = True Then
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
                        '-p_premio_puntualidad----------------------------------
                        Dim costo As Double
                        ' The worker key is trimmed and its single quotes are doubled, so a key
                        ' containing a quote does not break the Select filter literal.
                        Dim drDatosExtras() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "'")

                        ' With no matching row, costo stays 0. With several rows, only the first
                        ' is used, and a DBNull value gives 0.
                        If drDatosExtras.Length > 0 Then
                            costo = IIf(Not IsDBNull(drDatosExtras(0)("p_puntualidad")), drDatosExtras(0)("p_puntualidad"), 0)
                        End If

                        ' This depends on "DIASF" and "RETA" being calculated earlier in the same
                        ' collection. Any positive value there cancels the whole bonus.
                        If mCONCEPTOS.Item("DIASF").Total > 0 Or mCONCEPTOS.Item("RETA").Total > 0 Then
                            costo = 0
                        End If
                        '-------------------------------------------------------
                        .Total = costo
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento


                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus, computed like the punctuality bonus but read from the "p_asistencia"
    ''' column. It is cancelled only by a positive "DIASF", fully taxed, and not added to any
    ''' accumulator.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR

                With mCONCEPTOS.Item("41")

                    If .Capturado = True Then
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
                        '-p_premio_asistencia--------------------------------------
                        Dim costo As Double
                        ' The key is trimmed and its quotes are doubled before building the
                        ' filter. Only the first matching row is read.
                        Dim drDatosExtras() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "'")

                        If drDatosExtras.Length > 0 Then
                            costo = IIf(Not IsDBNull(drDatosExtras(0)("p_asistencia")), drDatosExtras(0)("p_asistencia"), 0)
                        End If

                        ' This requires "DIASF" to be computed before this function runs.
                        If mCONCEPTOS.Item("DIASF").Total > 0 Then
                            costo = 0
                        End If
                        '-------------------------------------------------------
                        .Total = costo
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund contribution. A captured concept uses Cap1 only and leaves Exento, Gravado and
    ''' "EXEN" untouched. The calculated path multiplies the daily salary by a percentage and the
    ''' paid days, limits the result to a prorated ceiling derived from the minimum salary, and
    ''' treats the whole result as exempt.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        If mCONCEPTOS.Item("42").Capturado = True Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            Else
                                mCONCEPTOS.Item("42").Total = 0
                            End If
                        Else

                            '----p_fondo_ahorro-------------------------
                            Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            ' Example: minimum salary 200 gives 200 × 30.4166 × 10 × 0.13 =
                            ' 7908.32.
                            Dim TopeSueldoImp As Double = SalarioMinimo * 30.4166 * 10 * 0.13 '10 veces el salario minimo,esto se utiliza mas abajo
                            ' Continuing, half of the ceiling is 3954.16 for the period.
                            TopeSueldoImp = TopeSueldoImp / 2 ' De pe a pa se utiliza la mitad del tope
                            Dim MesCompleto As Integer = mPERIODO.Dias
                            ' Paid days are the sum of the "DVIG", "DVAC" and "02" totals, so
                            ' those concepts must already be computed.
                            Dim DiasLV As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("02").Total
                            Dim TopeSueldo As Double     'lo que topa el ingreso(suel*fondo*dias) en la formula (suel*fondo*dl)

                            Dim PorcApor As Double
                            ' Workers whose TipoTrabajador starts with "S" use the FondoAhorroSp
                            ' rate; all others use FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PorcApor = gPARAMS02.FondoAhorroSp
                            Else
                                PorcApor = gPARAMS02.FondoAhorroCp
                            End If

                            ' The full-period contribution is tested against the ceiling. Example:
                            ' SueldoDiario 500, 15 days and 0.13 give 975, which is under 3954.16.
                            TopeSueldo = (mTRABAJADOR.SueldoDiario * MesCompleto) * PorcApor

                            ' Under the ceiling, pay salary × rate × paid days, for example 500 ×
                            ' 0.13 × 14 = 910. Over it, prorate the ceiling by paid days; for
                            ' example SueldoDiario 5000 gives 9750, above the ceiling, so 3954.16
                            ' / 15 × 14 = 3690.55.
                            If TopeSueldo <= TopeSueldoImp Then
                                TopeSueldo = (mTRABAJADOR.SueldoDiario * PorcApor) * DiasLV
                            Else
                                TopeSueldo = TopeSueldoImp / MesCompleto * DiasLV
                            End If

                            mCONCEPTOS.Item("42").Total = TopeSueldo
                            '-----------------------------------------------------

                            '---p_fondo_ahorro_IMPORTE_EXENTO-------------------------
                            mCONCEPTOS.Item("EX42").Total = TopeSueldo
                            '------------------------------------------------------------

                            '--- p_fondo_ahorro_EXENTO_ACUMULADO--------------------------
                            mCONCEPTOS("EXEN").Total += mCONCEPTOS.Item("EX42").Total
                            '-------------------------------------------------------------

                            .Item("42").Exento = TopeSueldo
                            ' Exento was just set to the full amount, so Gravado is 0 on the
                            ' calculated path.
                            .Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund interest. A captured concept uses the first nonzero of Cap1, Cap2 and Cap3, or
    ''' 0 if none; otherwise it keeps its existing Total. Exento and Gravado are both forced to 0,
    ''' and nothing is added to an accumulator.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("42A")

                If .Capturado = True Then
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

                mCONCEPTOS.Item("42A").Exento = 0
                mCONCEPTOS.Item("42A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Refund of the worker's savings fund, using the same capture rule as "42A". Exento and
    ''' Gravado are always 0, and no accumulator is changed.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44")

                If .Capturado = True Then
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
                ' Both parts are zeroed whatever Total holds, so this concept never counts as
                ' exempt or taxed income here.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
End Class
