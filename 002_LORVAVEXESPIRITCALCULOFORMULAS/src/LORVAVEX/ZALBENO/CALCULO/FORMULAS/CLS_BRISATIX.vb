' Computes payroll concept values for one worker and one period, writing each result into items of
' a concept collection keyed by short codes (mostly Total, sometimes also Cap1, Exento and
' Gravado) rather than returning it. The methods read totals that other methods have already
' written, so they depend on call order: the day counts (DVAC, DAUS, DINCAP and the DIAS items)
' come before DVIG and SEPD, and SEPD and DAUS come before the provisions PIMSP, PINFP, PROAG and
' AGUI. Rates and limits come from the global gPARAMS02, and lookup rows come from global
' DataTables. Each method catches any exception and shows it in a message box, so items written
' before a failure keep their new values and the rest are left unchanged.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_BRISATIX
        Implements I_FORMULARIO

        '49   '' ANEXO CONCEPTO PREVISION SOCIAL
        Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Adds the listed perception concepts into concept 49, then sets EX49 to that sum plus
            ' the exempt part of 45, capped at a daily base times days. Concept 49's Total is
            ' added to, never reset here, so a second call on the same collection adds the amounts
            ' again.
            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS

                            Dim UMAX325 As Double
                            Dim DiasT As Integer
                            Dim SalarioMX As Double

                            ' The cap scales with the days counted in DNOM plus DPEND, e.g. 15 + 0
                            ' = 15.
                            DiasT = .Item("DNOM").Total + .Item("DPEND").Total
                            ' AplicaUma "SI" on concept 49 selects gPARAMS02.UMA_Diario; any other
                            ' value selects SalarioMinimoDf. IIf evaluates both arguments before
                            ' choosing.
                            UMAX325 = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            SalarioMX = (UMAX325 * DiasT)

                            ' Drops the fractional part toward zero, e.g. a base of 108.57 times
                            ' 15 days is 1628.55, which becomes 1628.
                            SalarioMX = Decimal.Truncate(SalarioMX)

                            For Each xCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                                Dim xCLAVEXX As String
                                ' The key is matched between commas, so only a whole entry of
                                ' the parameter list matches, the last one included.
                                xCLAVEXX = xCONCEPTO.Clave.Trim & ","
                                ' Spaces are removed from the parameter list and the list is
                                ' wrapped in commas, so "A1, B2" becomes ",A1,B2," and key "B2" is
                                ' searched as ",B2,"; key "B" is searched as ",B," and does not
                                ' match. InStr gives 0 when the text is absent. Only concepts
                                ' whose TipoConcepto is "P" are added.
                                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & xCLAVEXX) And xCONCEPTO.TipoConcepto.Trim = "P" Then
                                    .Item("49").Total += xCONCEPTO.Total
                                End If
                            Next

                            ' EX49 is the gathered welfare total plus the exempt part of concept
                            ' 45, capped at SalarioMX.
                            .Item("EX49").Total = (.Item("49").Total + .Item("45").Exento)
                            ' Example: 49 totals 1500 and 45 has 300 exempt, so EX49 is 1800,
                            ' which is above a cap of 1628 and becomes 1628.
                            If .Item("EX49").Total > SalarioMX Then .Item("EX49").Total = SalarioMX

                        End With
                    End With
                End With
            Catch ex As Exception
                ' A failure stops the method here, and concepts already added to 49 stay added.
                MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets DVAC. A captured DVAC takes Cap1 only when Cap1 is nonzero. An uncaptured DVAC
        ''' takes the worker's DiasVacaciones only when it is positive. In every other case
        ''' DVAC.Total keeps whatever it already held.
        ''' </summary>
        Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim mDIAS As Integer = 0
            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            If .Item("DVAC").Capturado = True Then
                                If .Item("DVAC").Cap1 <> 0 Then
                                    .Item("DVAC").Total = .Item("DVAC").Cap1
                                End If
                            Else
                                Dim DiasVac As Integer = mTRABAJADOR.DiasVacaciones
                                If DiasVac > 0 Then
                                    .Item("DVAC").Total = DiasVac
                                End If
                            End If
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets DVIG, the days to pay as worked: the worker's DiasTrabajados minus vacation and
        ''' other paid day items, adjusted for absences by period category and parameters, and never
        ''' below zero.
        ''' </summary>
        Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim DiasV1 As Double = 0.0
            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            ' A captured value replaces the whole calculation, and Exit Function
                            ' skips every adjustment below, including the clamp at zero.
                            If .Item("DVIG").Capturado = True Then
                                .Item("DVIG").Total = .Item("DVIG").Cap1
                                Exit Function
                            Else
                                'Dias trabajados solo aplica para quincena hasta el dia 15 de la quincena
                                DiasV1 = .Item("DVAC").Cap1 + .Item("DIASC").Total + .Item("DIASX").Total + .Item("DPXP").Total + .Item("DIASZ").Total
                                ' DiasO sums the absence-type day items. It is subtracted, or
                                ' replaced by a fixed count, only when PagoVigencia is "NO".
                                Dim DiasO As Double = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASU").Total
                                ' Example: DiasTrabajados 15 and DiasV1 3 give 12.
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - DiasV1
                                ' Mid(...,1,1) is the first character of the trimmed category. A
                                ' weekly category ("S") is limited to 6 days; an empty category
                                ' matches neither "S" nor "Q".
                                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And .Item("DVIG").Total > 6 Then .Item("DVIG").Total = 6
                                ' When PagoVigencia is "NO", a weekly period with 6 or more
                                ' absence days is set to 6, and a "Q" period with 15 or more
                                ' absence days and PagoConfianza True is set to 15. Otherwise the
                                ' absences are subtracted, e.g. 12 days minus 4 absences gives 8.
                                If gPARAMS02.PagoVigencia = "NO" Then
                                    If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And DiasO >= 6 Then
                                        .Item("DVIG").Total = 6
                                    ElseIf Mid(mPERIODO.Categoria.Trim, 1, 1) = "Q" And DiasO >= 15 And gPARAMS02.PagoConfianza = True Then
                                        .Item("DVIG").Total = 15
                                    Else
                                        .Item("DVIG").Total -= DiasO
                                    End If
                                End If

                                Dim nFechaCorte1 As Date
                                Dim nFechaCorte2 As Date
                                Dim NumeroDiasInc As Integer = 0
                                ' TipoCorteVacaciones "A" uses the period's cutoff dates as the
                                ' window; any other value uses the period's start and end dates.
                                If gPARAMS02.TipoCorteVacaciones = "A" Then
                                    nFechaCorte1 = mPERIODO.FechaCorteInicial
                                    nFechaCorte2 = mPERIODO.FechaCorteFinal
                                Else
                                    nFechaCorte1 = mPERIODO.FechaInicial
                                    nFechaCorte2 = mPERIODO.FechaFinal
                                End If

                                '*** CONSULTA DE VACACIONES'''''''''''''''''''''''
                                '''''''' SI LA FECHA DEL ÚLTIMO MOVIMIENTO
                                ''''''' ESTA DENTRO DEL RANGO DE LAS FECHAS DE CORTE Y LA FECHA DE ÚLTIMO MOVIMIENTO
                                ''''''' SE ACTUALIZA EL VALOR DE LA FECHA QUE COMIENZA A CONTAR LA INCAPACIDAD.
                                If mTRABAJADOR.FechaUltimoMov >= nFechaCorte1 And mTRABAJADOR.FechaUltimoMov <= nFechaCorte2 Then
                                    ' A last movement that falls inside the window moves the start
                                    ' of the window up to that date, so earlier days are not
                                    ' counted.
                                    nFechaCorte1 = mTRABAJADOR.FechaUltimoMov
                                End If
                                ''** preparando busqueda de dias descansos TRABAJADOS '''
                                ''**la fecha de inicio debe ser la del ultimo movimiento en caso de existir un movimiento
                                ''* que impacte la fecha de inicio y que este dentro del rango del periodo de calculo
                                Dim nWhere As String
                                ' Single quotes in the worker key are doubled so DataTable.Select
                                ' parses the filter. The dates are written as quoted dd/MM/yyyy
                                ' text, and only rows with absence key 'V' are selected.
                                nWhere = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " _
                                                    + "and (fecha >= '" + Format(nFechaCorte1, "dd/MM/yyyy") + "' and fecha <='" + Format(nFechaCorte2, "dd/MM/yyyy") + "') " _
                                                    + "and (CLAVE_AUSENTISMO ='V')"
                                Dim DiasVAC() As DataRow
                                DiasVAC = gdtVACACIONES.Select(nWhere)
                                NumeroDiasInc = DiasVAC.Length
                                ' Clamp at zero, e.g. a "Q" period without PagoConfianza, with 10
                                ' days and 12 absence days, gives -2, which becomes 0.
                                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                            End If
                        End With
                    End With
                End With
            Catch ex As Exception
                ' The message includes the worker key to identify which worker failed.
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Resets SEPD to 0. Then, when PagoVigencia is "NO" and DAUS is below 7, turns each
        ''' absence-day item of at least one day into a fully taxable amount in its matching 02x
        ''' concept, and rewrites DAUS as the sum of those absence days.
        ''' </summary>
        Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim mDIAS As Integer = 0
            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            ' Factor applied per absence day. Example: 2 DIASF days give 2.32
                            ' before the CLS_TRABAJADORc.TruncaDecimalesDos call, and with
                            ' SueldoDiario 300 the amount is 2.32 × 300 = 696, stored as -696.
                            Dim DiasSS As Double = 1.16 '' ANTES 1.14
                            Dim DiasSD As Double

                            ' Whenever this method completes, SEPD ends with Total 0 and Cap1 0,
                            ' and the provisions that add SEPD into their day totals read that 0.
                            .Item("SEPD").Total = 0

                            If gPARAMS02.PagoVigencia = "NO" Then DiasSD = .Item("DNOM").Total / 6
                            If gPARAMS02.PagoVigencia <> "NO" Then DiasSD = .Item("DVIG").Total / 6

                            .Item("SEPD").Cap1 = 0
                            .Item("SEPD").Total = 0
                            ' Only the "NO" mode with fewer than 7 absence days writes the 02x
                            ' concepts; in other cases they keep their previous values.
                            If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                                Dim Fraccion As Double
                                If .Item("DIASF").Total >= 1 Then
                                    Fraccion = .Item("DIASF").Total * DiasSS
                                    Fraccion = CLS_TRABAJADORc.TruncaDecimalesDos(Fraccion, 2)
                                    .Item("02A").Cap1 = .Item("DIASF").Total
                                    ' Total and Gravado get the same negative amount, Exento is 0,
                                    ' and Cap1 holds the raw day count.
                                    .Item("02A").Total = Fraccion * mTrabajador.SueldoDiario * -1
                                    .Item("02A").Exento = 0
                                    .Item("02A").Gravado = Fraccion * mTrabajador.SueldoDiario * -1
                                End If
                                If .Item("DIASJ").Total >= 1 Then
                                    Fraccion = .Item("DIASJ").Total * DiasSS
                                    Fraccion = CLS_TRABAJADORc.TruncaDecimalesDos(Fraccion, 2)
                                    .Item("02L").Cap1 = .Item("DIASJ").Total
                                    .Item("02L").Total = Fraccion * mTrabajador.SueldoDiario * -1
                                    .Item("02L").Exento = 0
                                    .Item("02L").Gravado = Fraccion * mTrabajador.SueldoDiario * -1
                                End If
                                If .Item("DIASM").Total >= 1 Then
                                    Fraccion = .Item("DIASM").Total * DiasSS
                                    Fraccion = CLS_TRABAJADORc.TruncaDecimalesDos(Fraccion, 2)
                                    .Item("02C").Cap1 = .Item("DIASM").Total
                                    .Item("02C").Total = Fraccion * mTrabajador.SueldoDiario * -1
                                    .Item("02C").Exento = 0
                                    .Item("02C").Gravado = Fraccion * mTrabajador.SueldoDiario * -1
                                End If
                                If .Item("DIAST").Total >= 1 Then
                                    Fraccion = .Item("DIAST").Total * DiasSS
                                    Fraccion = CLS_TRABAJADORc.TruncaDecimalesDos(Fraccion, 2)
                                    .Item("02D").Cap1 = .Item("DIAST").Total
                                    .Item("02D").Total = Fraccion * mTrabajador.SueldoDiario * -1
                                    .Item("02D").Exento = 0
                                    .Item("02D").Gravado = Fraccion * mTrabajador.SueldoDiario * -1
                                End If
                                If .Item("DIASO").Total >= 1 Then
                                    ' DIASO days are used as they are, without the 1.16 factor or
                                    ' the truncation call, e.g. 2 days at 300 give -600.
                                    Fraccion = (.Item("DIASO").Total)
                                    .Item("02E").Cap1 = .Item("DIASO").Total
                                    .Item("02E").Total = Fraccion * mTrabajador.SueldoDiario * -1
                                    .Item("02E").Exento = 0
                                    .Item("02E").Gravado = Fraccion * mTrabajador.SueldoDiario * -1
                                End If
                                If .Item("DIASP").Total >= 1 Then
                                    Fraccion = .Item("DIASP").Total * DiasSS
                                    Fraccion = CLS_TRABAJADORc.TruncaDecimalesDos(Fraccion, 2)
                                    .Item("02F").Cap1 = .Item("DIASP").Total
                                    .Item("02F").Total = Fraccion * mTrabajador.SueldoDiario * -1
                                    .Item("02F").Exento = 0
                                    .Item("02F").Gravado = Fraccion * mTrabajador.SueldoDiario * -1
                                End If
                                If .Item("DIASR").Total >= 1 Then
                                    Fraccion = .Item("DIASR").Total * DiasSS
                                    Fraccion = CLS_TRABAJADORc.TruncaDecimalesDos(Fraccion, 2)
                                    .Item("02G").Cap1 = .Item("DIASR").Total
                                    .Item("02G").Total = Fraccion * mTrabajador.SueldoDiario * -1
                                    .Item("02G").Exento = 0
                                    .Item("02G").Gravado = Fraccion * mTrabajador.SueldoDiario * -1
                                End If
                                If .Item("DIASS").Total >= 1 Then
                                    Fraccion = .Item("DIASS").Total * DiasSS
                                    Fraccion = CLS_TRABAJADORc.TruncaDecimalesDos(Fraccion, 2)
                                    .Item("02H").Cap1 = .Item("DIASS").Total
                                    .Item("02H").Total = Fraccion * mTrabajador.SueldoDiario * -1
                                    .Item("02H").Exento = 0
                                    .Item("02H").Gravado = Fraccion * mTrabajador.SueldoDiario * -1
                                End If

                                ' DIASC and DIASX produce positive amounts, unlike the absence
                                ' items above.
                                If .Item("DIASC").Total >= 1 Then
                                    Fraccion = .Item("DIASC").Total * DiasSS
                                    Fraccion = CLS_TRABAJADORc.TruncaDecimalesDos(Fraccion, 2)
                                    .Item("02I").Cap1 = .Item("DIASC").Total
                                    .Item("02I").Total = Fraccion * mTrabajador.SueldoDiario
                                    .Item("02I").Exento = 0
                                    .Item("02I").Gravado = Fraccion * mTrabajador.SueldoDiario
                                End If
                                If .Item("DIASX").Total >= 1 Then
                                    Fraccion = .Item("DIASX").Total * DiasSS
                                    Fraccion = CLS_TRABAJADORc.TruncaDecimalesDos(Fraccion, 2)
                                    .Item("02J").Cap1 = .Item("DIASX").Total
                                    .Item("02J").Total = Fraccion * mTrabajador.SueldoDiario
                                    .Item("02J").Exento = 0
                                    .Item("02J").Gravado = Fraccion * mTrabajador.SueldoDiario
                                End If
                                '******************************************
                                If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                                    ' DAUS becomes the sum of nine absence items, DIASJ included
                                    ' but DIASC and DIASX excluded, e.g. 1 DIASF + 2 DINCAP gives
                                    ' 3. PIMSP and PINFP later subtract this value.
                                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total
                                End If
                            End If

                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets DAUS. A nonzero Cap1, or a captured flag, makes Cap1 the Total, so a captured zero
        ''' gives 0; otherwise the worker's DiasAusentismo is used.
        ''' </summary>
        Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                            .Item("DAUS").Total = .Item("DAUS").Cap1
                            Exit Function
                        Else
                            .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Counts the worker's absence rows of type 'PE' dated from the period's start to end date,
        ''' both ends included, and stores the count in DPE. Each row counts as one day.
        ''' </summary>
        Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO
                            System.Diagnostics.Debug.WriteLine("FechaInicial : " & mPERIODO.FechaInicial & "   FechaFinal : " & mPERIODO.FechaFinal)

                            Dim xTabla As DataTable
                            xTabla = mTRABAJADOR.GetAusentismos
                            Dim DiasAUSENT As Integer
                            ' When GetAusentismos returns Nothing, DiasAUSENT keeps its default of
                            ' 0, so DPE is set to 0.
                            If Not xTabla Is Nothing Then
                                Dim xWhere As String
                                ' Dates go between # signs in MM/dd/yyyy order, the form
                                ' DataTable.Select reads as date literals.
                                xWhere = "(fecha_ausentismo>=#" + Format(mPERIODO.FechaInicial, "MM/dd/yyyy") + "#) AND " _
                                            + "(fecha_ausentismo<=#" + Format(mPERIODO.FechaFinal, "MM/dd/yyyy") + "#)" _
                                            + " AND (tipo_ausentismo IN ('PE'))"
                                Dim rAUSENT() As DataRow = xTabla.Select(xWhere)
                                DiasAUSENT = rAUSENT.Length
                            End If
                            System.Diagnostics.Debug.WriteLine("FechaInicial : " & mPERIODO.FechaInicial & "   FechaFinal : " & mPERIODO.FechaFinal & "  total: " & DiasAUSENT)
                            mCONCEPTOS.Item("DPE").Total = DiasAUSENT
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Copies the worker's DiasDescanso into DDESC with no captured override.
        ''' </summary>
        Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
                End With
            Catch ex As Exception
                MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same rule as DAUS: a nonzero Cap1 or a captured flag makes Cap1 the Total; otherwise the
        ''' worker's DiasIncapacidad is used.
        ''' </summary>
        Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Exit Function
                    Else
                        .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
            End Try
        End Function
        '' PROVISION (PIMSP) de IMSS
        Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Builds the employer social-security provision: several amounts, each a salary base
            ' times a day count times a rate from the newest row of dbPORCIMSS. It stores the IV
            ' and CV amounts in PROIV and PROCV and a sum of amounts in PIMSP.
            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            Dim UMAxS1 As Double
                            Dim UMAxS25 As Double
                            Dim UMAxS3 As Double
                            Dim CondiPatronales() As DataRow
                            Dim RPatronal As DataRow
                            Dim RIESGOT, PIMSP_CF, PIMSP_CP, PIMSP_AGUI, PIMSP_RET, PIMSP_IV, PIMSP_GUARD As Double
                            Dim PIMSP_Monto_CF, PIMSP_MontoCP_Ext3UMA, PIMSP_MONTO_RIESGOT As Double
                            Dim PIMSP_Monto_AGUI, PIMSP_Monto_RET, PIMSP_MontoCV, PIMSP_MontoCV_Ext25UMA, PIMSP_MontoIV, IVST, PIMSP_MontoIV_Ext25UMA, PIMSP_MontoGuard As Double

                            'Búsqueda de Salario Mínimo
                            UMAxS1 = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Thresholds as multiples of the daily base, e.g. a base of 100 gives
                            ' 2500 and 300.
                            UMAxS25 = UMAxS1 * 25 'Extra en Cuota patronal de Invalidez y Guardería 
                            UMAxS3 = UMAxS1 * 3 'Extra en Cuota patronal de IMSS

                            'Busqueda de condiciones patronales
                            CondiPatronales = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                            ' Sorting by FECHA DESC puts the newest row dated on or before now
                            ' first. With no row, every rate stays 0, so every amount built on
                            ' these rates is 0.
                            If CondiPatronales.Length > 0 Then
                                RPatronal = CondiPatronales(0)
                                PIMSP_CF = RPatronal.Item("cfp")
                                PIMSP_CP = RPatronal.Item("cpp")
                                PIMSP_AGUI = RPatronal.Item("pdp")
                                PIMSP_RET = RPatronal.Item("crpp")
                                PIMSP_IV = RPatronal.Item("ivp")
                                PIMSP_GUARD = RPatronal.Item("guard")
                                IVST = RPatronal.Item("ivst")
                                ' Null columns give 0. Two of these variables hold rates here that
                                ' are later overwritten by amounts computed from those rates.
                                PIMSP_MONTO_RIESGOT = IIf(Not IsDBNull(RPatronal.Item("retiro")), RPatronal.Item("retiro"), 0)
                                PIMSP_MontoCV = IIf(Not IsDBNull(RPatronal.Item("cvp")), RPatronal.Item("cvp"), 0)
                                PIMSP_MontoIV_Ext25UMA = IIf(Not IsDBNull(RPatronal.Item("APINF")), RPatronal.Item("APINF"), 0)
                            End If

                            ' PROVISION CUOTAS PATRONALES'''''''''''''''''''''''''''''''''''''

                            Dim Dias_copec_inc, Dias_enfermo As Integer
                            Dias_copec_inc = .Item("DAUS").Total
                            ' Sick-type days are subtracted from every day base below; DAUS days
                            ' are also subtracted in the bases for risk, IV, nursery and CV.
                            Dias_enfermo = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total
                            ' Example: DNOM 15 and the other items 0 give DiasTT 15. SEPD adds 0
                            ' once c_SEPD_SeptimoDia has run.
                            Dim DiasTT As Double = (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total)

                            ''Búsqueda de Prima de Riesgo de Trabajo
                            CondiPatronales = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Replace("'", "''") & "'")
                            ' The first registration row for the worker supplies the work-risk
                            ' rate; with no row the rate is 0.
                            If CondiPatronales.Length > 0 Then
                                RPatronal = CondiPatronales(0)
                                RIESGOT = RPatronal.Item("RIESGO_TRABAJO")
                            Else
                                RIESGOT = 0
                            End If

                            'PRI en Cuotas Fijas
                            PIMSP_Monto_CF = UMAxS1 * (DiasTT - Dias_enfermo) * (PIMSP_CF / 100)
                            'PrI en Cuotas Porcentuales
                            If mTRABAJADOR.SueldoIntegrado > UMAxS3 Then
                                ' Only the part of the integrated salary above three bases counts,
                                ' e.g. (400 - 300) × 15 days × rate.
                                PIMSP_MontoCP_Ext3UMA = (mTRABAJADOR.SueldoIntegrado - UMAxS3) * (DiasTT - Dias_enfermo) * (PIMSP_CP / 100)
                            Else
                                PIMSP_MontoCP_Ext3UMA = 0
                            End If
                            'PRI en Cuota de Pensionados y Dependientes
                            PIMSP_Monto_AGUI = mTRABAJADOR.SueldoIntegrado * (DiasTT - Dias_enfermo) * (PIMSP_AGUI / 100)
                            'PRI en Cuota de Retiro
                            PIMSP_Monto_RET = mTRABAJADOR.SueldoIntegrado * (DiasTT - Dias_enfermo) * (PIMSP_RET / 100)
                            'PRI en Cuota de Riesgos de trabajo
                            PIMSP_MONTO_RIESGOT = mTRABAJADOR.SueldoIntegrado * (DiasTT - (Dias_copec_inc + Dias_enfermo)) * (RIESGOT / 100)
                            'IV si el SDI es Menor ó Igual a 25 UMA se calcula el Ingreso Variable Límite Superior Tres Salarios Mínimos
                            If mTRABAJADOR.SueldoIntegrado >= UMAxS25 Then
                                ' At or above 25 bases, the base times IVST replaces the
                                ' integrated salary as the daily amount.
                                PIMSP_MontoIV = UMAxS1 * IVST * (DiasTT - (Dias_copec_inc + Dias_enfermo)) * (PIMSP_IV / 100)
                            Else
                                PIMSP_MontoIV = mTRABAJADOR.SueldoIntegrado * (DiasTT - (Dias_copec_inc + Dias_enfermo)) * (PIMSP_IV / 100)
                            End If
                            'Guardería y previsión social
                            PIMSP_MontoGuard = mTRABAJADOR.SueldoIntegrado * (DiasTT - (Dias_copec_inc + Dias_enfermo)) * (PIMSP_GUARD / 100)

                            'Cuota Fija sobre El Excedente de 25 salarios mínimos
                            If mTRABAJADOR.SueldoIntegrado >= UMAxS25 Then
                                PIMSP_MontoCV_Ext25UMA = UMAxS1 * IVST * (DiasTT - (Dias_copec_inc + Dias_enfermo)) * (PIMSP_MontoCV / 100)
                                ' The APINF rate read earlier is used as a percentage here, and
                                ' the result replaces it in the same variable.
                                PIMSP_MontoIV_Ext25UMA = UMAxS1 * IVST * DiasTT * (PIMSP_MontoIV_Ext25UMA / 100)
                            Else
                                PIMSP_MontoCV_Ext25UMA = mTRABAJADOR.SueldoIntegrado * (DiasTT - (Dias_copec_inc + Dias_enfermo)) * (PIMSP_MontoCV / 100)
                                PIMSP_MontoIV_Ext25UMA = mTRABAJADOR.SueldoIntegrado * DiasTT * (PIMSP_MontoIV_Ext25UMA / 100)

                            End If

                            .Item("PROIV").Total = PIMSP_MontoIV
                            .Item("PROCV").Total = PIMSP_MontoCV_Ext25UMA
                            ' This sum includes PROIV and PROCV but not the APINF amount computed
                            ' above.
                            .Item("PIMSP").Total = (PIMSP_Monto_CF + PIMSP_MontoCP_Ext3UMA) + PIMSP_Monto_AGUI + PIMSP_Monto_RET + PIMSP_MONTO_RIESGOT + PIMSP_MontoIV + PIMSP_MontoGuard + PIMSP_MontoCV_Ext25UMA
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
            End Try

        End Function

        '' PROVISION PARA INFONAVIT
        Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' PINFP is 5% of the integrated salary times days paid minus DAUS, e.g. 400 × (15 - 1)
            ' × 0.05 = 280.
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim Dias_copec_incap As Integer
                        Dias_copec_incap = .Item("DAUS").Total
                        Dim DiasTT As Double = (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total)
                        .Item("PINFP").Total = ((mTRABAJADOR.SueldoIntegrado * (DiasTT - Dias_copec_incap) * (0.05)))
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
            End Try
        End Function

        '' PROVISION AGUINALDO
        Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Reads the yearly bonus days for the worker's type and year of service and prorates
            ' them over the period's paid days at the daily salary, writing the result to PROAG.
            Try
                With mCONCEPTOS
                    Dim rTable() As DataRow
                    Dim antiguedad As Integer
                    Dim totalAGUINALDODIAS As Double
                    ' antiguedad is the number of full years of service plus one. A worker
                    ' hired in December with a period ending the next January has 0 full
                    ' years, so antiguedad is 1.
                    antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' The year number is compared as quoted text. Single quotes in the worker type
                    ' are doubled for the filter.
                    rTable = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
                    ' With no matching row, totalAGUINALDODIAS stays 0 and PROAG is set to 0.
                    If rTable.Length > 0 Then
                        Dim AntiguedadTablaT As Integer = rTable(0).Item("dias_aguinaldo")
                        ' Example: 15 table days, 15 paid days and a daily salary of 300 give
                        ' 15/365 × 15 × 300 ≈ 184.93.
                        totalAGUINALDODIAS = (AntiguedadTablaT / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("PROAG").Total = totalAGUINALDODIAS
                End With
            Catch ex As Exception
                MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
            End Try

        End Function

        '' AGUI
        Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but writes the
            ' result to AGUI.
            Try
                With mCONCEPTOS
                    Dim rTable() As DataRow
                    Dim antiguedad As Integer
                    Dim totalAGUINALDODIAS As Double
                    ' The year count plus one selects the table row, as in the aguinaldo
                    ' provision, so a worker in the first year uses row 1.
                    antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    rTable = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
                    If rTable.Length > 0 Then
                        Dim AgniTablaT As Integer = rTable(0).Item("dias_aguinaldo")
                        totalAGUINALDODIAS = (AgniTablaT / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("AGUI").Total = totalAGUINALDODIAS

                End With
            Catch ex As Exception
                MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
            End Try

        End Function

    End Class
End Namespace
