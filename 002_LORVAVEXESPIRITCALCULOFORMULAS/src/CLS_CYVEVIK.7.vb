' Computes one worker's payroll concepts in three groups: day counts (rest days within vacations,
' vacation days, days in force, payroll days, seventh day), aggregates of other concepts (social
' welfare, exempt, deductible split, taxed totals), and provisions (IMSS, INFONAVIT, aguinaldo).
' Every method takes the worker, the period and the concept collection, and reads and writes the
' Total and Cap1 values of concepts looked up by key, using gPARAMS02 settings and tables held in
' MOD_TABLAS. Methods read totals written by other methods, such as DVAC, DNOM, SEPD and DAUS, so
' the call order decides which values each one sees. A concept marked Capturado generally takes
' its Cap1 as Total instead of being computed. Any exception is shown in a message box that names
' the method, and the concepts keep whatever values they held when the error occurred.
Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts rows of type 'X' in the absence table for this worker inside the period window and
    ''' stores the count in DIASX. The count is computed only when PagoVigencia is "NO"; with any
    ''' other setting and no captured value, DIASX Total is left unchanged.
    ''' </summary>
    Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim nDias As Integer = 0
            ' A captured value overrides the calculation, and no table lookup is done.
            If oConceptos.Item("DIASX").Capturado = True Then
                oConceptos.Item("DIASX").Total = oConceptos.Item("DIASX").Cap1
            Else
                Dim dFechaInicial, dFechaFinal As Date
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" selects the cut-off dates of the period; any other value selects the
                    ' calendar dates of the period.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaInicial = oPeriodo.FechaCorteInicial
                        dFechaFinal = oPeriodo.FechaCorteFinal
                    Else
                        dFechaInicial = oPeriodo.FechaInicial
                        dFechaFinal = oPeriodo.FechaFinal
                    End If
                    ' If the worker's last movement falls inside the window, the window starts at
                    ' that date, so earlier days are not counted. Example: a window of 01/03 to
                    ' 15/03 and a last movement on 10/03 count only 10/03 to 15/03.
                    If oTrabajador.FechaUltimoMov >= dFechaInicial And oTrabajador.FechaUltimoMov <= dFechaFinal Then dFechaInicial = oTrabajador.FechaUltimoMov

                    ' The worker key is trimmed, and both date bounds are written as dd/MM/yyyy
                    ' text inside quotes.
                    Dim sFiltro As String = "(cve146='" & oTrabajador.Clave.Trim & "') and " & _
                                            "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and " & _
                                            "fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='X')"

                    Dim rsDias() As DataRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(sFiltro)

                    ' Each matching row counts as one day, so no match gives 0.
                    nDias = rsDias.Length
                    oConceptos.Item("DIASX").Total = nDias
                End If
            End If
        Catch ex As Exception
            ' The Total keeps the value it had before the failing step.
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as DIASX, but it reads the vacation table, rows with CLAVE_AUSENTISMO 'V', and
    ''' the TipoCorteVacaciones setting. It runs whatever the PagoVigencia setting is.
    ''' </summary>
    Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim nDias As Integer = 0
            If oConceptos.Item("DVAC").Capturado = True Then
                oConceptos.Item("DVAC").Total = oConceptos.Item("DVAC").Cap1
            Else
                Dim dFechaInicial, dFechaFinal As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    dFechaInicial = oPeriodo.FechaCorteInicial
                    dFechaFinal = oPeriodo.FechaCorteFinal
                Else
                    dFechaInicial = oPeriodo.FechaInicial
                    dFechaFinal = oPeriodo.FechaFinal
                End If
                ' Starts the window at the worker's last movement when that date lies inside it,
                ' as in DIASX.
                If oTrabajador.FechaUltimoMov >= dFechaInicial And oTrabajador.FechaUltimoMov <= dFechaFinal Then dFechaInicial = oTrabajador.FechaUltimoMov
                Dim sFiltro As String = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and " & _
                                        "(FECHA>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and " & _
                                        "FECHA<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and " & _
                                        "(CLAVE_AUSENTISMO ='V')"

                Dim rsDias() As DataRow = MOD_TABLAS.gdtVACACIONES.Select(sFiltro)
                ' One row counts as one vacation day.
                nDias = rsDias.Length

                oConceptos.Item("DVAC").Total = nDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DVIG is the worker's DiasTrabajados minus the vacation-like days DVAC, DIASC and DPXP, so
    ''' those totals must already be computed. Example: 15 worked days with DVAC 3, DIASC 1 and DPXP
    ''' 0 give 11.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim nDiasVacaciones As Double = 0
        Dim nDiasOtros As Double = 0
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc = Nothing
        Try
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS
            If oConceptos.Item("DVIG").Capturado = True Then
                oConceptos.Item("DVIG").Total = oConceptos.Item("DVIG").Cap1
            Else
                nDiasVacaciones = oConceptos.Item("DVAC").Total + oConceptos.Item("DIASC").Total + oConceptos.Item("DPXP").Total
                ' This sum of absence totals is used only for the fortnightly override below.
                nDiasOtros = (oConceptos.Item("DIASF").Total + _
                              oConceptos.Item("DIASO").Total + _
                              oConceptos.Item("DIASP").Total + _
                              oConceptos.Item("DIASR").Total + _
                              oConceptos.Item("DIASS").Total)
                oConceptos.Item("DVIG").Total = (oTrabajador.DiasTrabajados - nDiasVacaciones)
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Under PagoVigencia "NO", a period whose category starts with "Q" and has 15
                    ' or more other days gets DVIG set to 15, replacing the subtraction. Example:
                    ' DIASF 10 plus DIASO 5 gives 15, so DVIG becomes 15.
                    If Mid(oPeriodo.Categoria, 1, 1) = "Q" And nDiasOtros >= 15 Then
                        oConceptos.Item("DVIG").Total = 15
                    End If
                End If
                ' Floors the result at zero. Example: 2 worked days against 5 vacation days give
                ' -3, which becomes 0.
                If oConceptos.Item("DVIG").Total < 0 Then oConceptos.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            ' The worker key is shown in the message, and oTrabajador starts as Nothing before the
            ' assignment.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DNOM is the count of payroll days. A captured DNOM wins; otherwise a captured DVIG is used;
    ''' otherwise the value is derived from worked days according to PagoVigencia. It reads SEPD,
    ''' which c_SEPD_SeptimoDia derives from DNOM, so whichever method runs first sees the other's
    ''' previous value.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim nTotalDiasLaborados As Double = 0
        Dim nTotalDiasNoLaborados As Double = 0
        Dim nTotalLaborados As Double = 0
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc = Nothing
        Try
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS
            ' A captured DNOM also overwrites DVIG Total, so later readers of DVIG see the same
            ' number.
            If oConceptos.Item("DNOM").Capturado = True Then
                oConceptos.Item("DNOM").Total = oConceptos.Item("DNOM").Cap1
                oConceptos.Item("DVIG").Total = oConceptos.Item("DNOM").Cap1
            Else
                ' Copies the DVIG Total, which c_DVIG_DiasTrabajados set from Cap1 if it ran
                ' earlier.
                If oConceptos.Item("DVIG").Capturado = True Then
                    oConceptos.Item("DNOM").Total = oConceptos.Item("DVIG").Total
                Else
                    ' Under "SI" the result is worked days minus DVAC plus SEPD. Both accumulators
                    ' are still zero at this point. Example: 15 − 2 + 2.5 = 15.5.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        oConceptos.Item("DNOM").Total = oTrabajador.DiasTrabajados - oConceptos.Item("DVAC").Total
                        nTotalLaborados = oConceptos.Item("DNOM").Total
                        oConceptos.Item("DNOM").Total = (nTotalLaborados - _
                                                        (nTotalDiasLaborados + nTotalDiasNoLaborados) + _
                                                        oConceptos.Item("SEPD").Total)
                    Else
                        ' Under any other setting, the start is worked days plus SEPD minus DVAC
                        ' and DIASC, floored at zero, and then DAUS is subtracted.
                        nTotalLaborados = (oTrabajador.DiasTrabajados + oConceptos.Item("SEPD").Total)
                        nTotalDiasLaborados = oConceptos.Item("DVAC").Total + oConceptos.Item("DIASC").Total
                        nTotalDiasNoLaborados = (oConceptos.Item("DIASF").Total + _
                                                 oConceptos.Item("DINCAP").Total + _
                                                 oConceptos.Item("DIASM").Total + _
                                                 oConceptos.Item("DIAST").Total + _
                                                 oConceptos.Item("DIASO").Total + _
                                                 oConceptos.Item("DIASP").Total + _
                                                 oConceptos.Item("DIASR").Total + _
                                                 oConceptos.Item("DIASS").Total)
                        oConceptos.Item("DNOM").Total = (nTotalLaborados - nTotalDiasLaborados)
                        If oConceptos.Item("DNOM").Total < 0 Then oConceptos.Item("DNOM").Total = 0
                        ' Copies each absence Total into its Cap1, so Cap1 mirrors the computed
                        ' values from here on.
                        oConceptos.Item("DIASF").Cap1 = oConceptos.Item("DIASF").Total
                        oConceptos.Item("DINCAP").Cap1 = oConceptos.Item("DINCAP").Total
                        oConceptos.Item("DIASM").Cap1 = oConceptos.Item("DIASM").Total
                        oConceptos.Item("DIAST").Cap1 = oConceptos.Item("DIAST").Total
                        oConceptos.Item("DIASO").Cap1 = oConceptos.Item("DIASO").Total
                        oConceptos.Item("DIASP").Cap1 = oConceptos.Item("DIASP").Total
                        oConceptos.Item("DIASR").Cap1 = oConceptos.Item("DIASR").Total
                        oConceptos.Item("DIASS").Cap1 = oConceptos.Item("DIASS").Total
                        ' DAUS is the sum of seven absence concepts and leaves DINCAP out.
                        ' c_SEPD_SeptimoDia later stores a DAUS Total that includes DINCAP.
                        oConceptos.Item("DAUS").Cap1 = oConceptos.Item("DIASM").Cap1 + oConceptos.Item("DIAST").Cap1 + oConceptos.Item("DIASF").Cap1 + oConceptos.Item("DIASO").Cap1 + oConceptos.Item("DIASP").Cap1 + oConceptos.Item("DIASR").Cap1 + oConceptos.Item("DIASS").Cap1
                        oConceptos.Item("DAUS").Total = oConceptos.Item("DIASM").Total + oConceptos.Item("DIAST").Total + oConceptos.Item("DIASF").Total + oConceptos.Item("DIASO").Total + oConceptos.Item("DIASP").Total + oConceptos.Item("DIASR").Total + oConceptos.Item("DIASS").Total
                        oConceptos.Item("DAUS").Total = oConceptos.Item("DIASF").Total + oConceptos.Item("DIASM").Total + oConceptos.Item("DIAST").Total + oConceptos.Item("DIASO").Total + oConceptos.Item("DIASP").Total + oConceptos.Item("DIASR").Total + oConceptos.Item("DIASS").Total
                        ' Example: 15 worked days plus SEPD 2.5 minus DVAC 2 give 15.5. With DIASF
                        ' 1 and DIASM 2, DAUS is 3, so DNOM is 12.5.
                        oConceptos.Item("DNOM").Total = oConceptos.Item("DNOM").Total - oConceptos.Item("DAUS").Total

                    End If
                End If
            End If
            ' This final floor applies to every branch, including a captured value.
            If oConceptos.Item("DNOM").Total < 0 Then oConceptos.Item("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Stores DVIG/6 as the SEPD Total and DNOM/6 as its Cap1, except for 7-day periods, where both
    ''' are zero. It then refreshes DAUS when PagoVigencia is "NO".
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim nDobles As Integer = 0
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc = Nothing
        Dim nDobleDeNomina As Object
        Try
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS
            If oConceptos.Item("SEPD").Capturado = True Then
                oConceptos.Item("SEPD").Total = oConceptos.Item("SEPD").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    nDobleDeNomina = oConceptos.Item("DNOM").Total / 6
                Else
                    nDobleDeNomina = oConceptos.Item("DVIG").Total / 6
                End If
                ' Both values are set whatever the PagoVigencia setting is. Example: DNOM 12 gives
                ' Cap1 2, and DVIG 15 gives Total 2.5.
                oConceptos.Item("SEPD").Cap1 = oConceptos.Item("DNOM").Total / 6
                oConceptos.Item("SEPD").Total = (oConceptos.Item("DVIG").Total / 6)
                ' A 7-day period pays no seventh day through this concept.
                If oPeriodo.Dias = 7 Then
                    oConceptos.Item("SEPD").Cap1 = 0
                    oConceptos.Item("SEPD").Total = 0
                End If
            End If
            ' Runs even when SEPD was captured. It replaces the DAUS Total set by
            ' c_DNOM_DiasDeNomina with a sum that includes DINCAP, and c_PIMSP_PROVISION_IMSS_
            ' relies on that when it subtracts DINCAP from DAUS.
            If gPARAMS02.PagoVigencia = "NO" Then
                oConceptos.Item("DAUS").Total = oConceptos.Item("DIASF").Total + _
                                                oConceptos.Item("DINCAP").Total + _
                                                oConceptos.Item("DIASM").Total + _
                                                oConceptos.Item("DIAST").Total + _
                                                oConceptos.Item("DIASO").Total + _
                                                oConceptos.Item("DIASP").Total + _
                                                oConceptos.Item("DIASR").Total + _
                                                oConceptos.Item("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the totals of perception concepts listed in ConceptosPrevisionSocial to concept 49 and
    ''' copies the result to EX49. Concept 49 is not reset first, so the sum builds on whatever
    ''' Total it already holds.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mConcepto As CLS_CONCEPTO
            Dim sConcepto As String
            Dim oFP As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                ' Wrapping the key and the list in commas stops partial matches. Example: the list
                ' "10, 49" becomes ",10,49,", so key "10" matches as ",10," but key "4" does not
                ' match.
                sConcepto = "," & mConcepto.Clave.Trim() & ","
                ' A concept counts when its key appears as a whole comma-delimited entry in
                ' ConceptosPrevisionSocial. InStr returns a position, and any nonzero position
                ' passes the test.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", sConcepto) And _
                    mConcepto.TipoConcepto.Trim = "P" Then
                    ' Concept 49 is looked up again on each match.
                    oFP = oConceptos.Item("49")
                    oFP.Total = (oFP.Total + mConcepto.Total)
                End If
            Next
            ' EX49 mirrors concept 49 after the loop.
            oConceptos.Item("EX49").Total = oConceptos.Item("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums Exento into EXEN. And binds tighter than Or, so a concept counts when it is a
    ''' perception with a nonzero Total, or when its key is "49" whatever its type or Total. EXEN is
    ''' rebuilt from zero on each call.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim nExento As Double = 0
            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim = "P" And mConcepto.Total <> 0 Or mConcepto.Clave.Trim = "49" Then
                    nExento += mConcepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = nExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage into EXDED and the remainder EXNDE. Example:
    ''' EXEN 1000 with a factor of 30 gives 300 and 700. A factor of zero leaves both concepts
    ''' untouched.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim nFactor As Double = (gPARAMS02.FactorSubcidio / 100)
                Dim nEXDED As Double = oConceptos.Item("EXEN").Total * nFactor
                Dim nEXNDE As Double = oConceptos.Item("EXEN").Total - nEXDED

                oConceptos.Item("EXDED").Total = nEXDED
                oConceptos.Item("EXNDE").Total = nEXNDE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Groups Gravado by Reglamento 80, 86 and 79 into PGR1, PGR2 and PGR3. Any other Reglamento
    ''' value is ignored, and all three totals are rebuilt from zero on each call.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim nGravadoNormal As Double = 0
            Dim nGravadoIntrinseco As Double = 0
            Dim nGravadoMixto As Double = 0
            For Each mConcepto In mCONCEPTOS
                Select Case mConcepto.Reglamento
                    Case 80
                        nGravadoNormal += mConcepto.Gravado
                    Case 86
                        nGravadoIntrinseco += mConcepto.Gravado
                    Case 79
                        nGravadoMixto += mConcepto.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = nGravadoNormal
            mCONCEPTOS.Item("PGR2").Total = nGravadoIntrinseco
            mCONCEPTOS.Item("PGR3").Total = nGravadoMixto
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    '--------------------------------------------------------------------
    'PROVISIONES
    '================================
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Builds the IMSS provision as eight shares. Each share is a salary base times a day count
        ' times a rate percentage, and it writes PROIV, PROCV and PIMSP.
        Try
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            '-----------------------------------------------------
            Dim nSalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            ' Thresholds of 25 and 3 times the SalarioMinimoDf value; the integrated salary is
            ' compared with them below.
            Dim nSueldoMinimoVeces25 As Double = nSalarioMinimoDf * 25
            Dim nSueldoMinimoVeces3 As Double = nSalarioMinimoDf * 3
            '-----------------------------------------------------
            Dim nPorcCuotaFija As Double
            Dim nPorcCuotaProfesionales As Double, nPorcCFB As Double
            Dim nPorcPrestaDerechoPago As Double, nPorcGastosMedicosPens As Double
            Dim nPorcGuarderias As Double
            Dim nPorcCesantiaVejez As Double, nPorcAportacionInfonavit As Double
            '-----------------------------------------------------
            Dim nCuotaFija As Double, nCuotaProfesionales As Double, nCFB As Double
            Dim nPrestaDerechoPago As Double, nGastosMedicosPen1 As Double
            Dim nGuarderias As Double, nCesantiaVejez As Double, nVejez4 As Double, nAportacionInfonavit As Double
            '-----------------------------------------------------
            Dim nRetiro As Double
            Dim nDiasInsdentes As Integer, nSalarioBase As Integer
            '-----------------------------------------------------
            Dim rsPorcIMSS() As DataRow
            Dim rsRiesgos() As DataRow

            Dim rPorcIMSS As DataRow
            Dim nRiesgo As Double
            Dim nIncapacidad As Integer
            Dim nCuotaAportInfonavit As Double

            '-----------------------------------------------------
            '         VARIABLES PARA EL PROCESO DE IMSS
            '-----------------------------------------------------

            nSalarioBase = IIf(Mid(oPeriodo.Categoria, 1, 1) = "S", 1, 0)
            Dim nDiasMes As Integer = DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            Dim nDiasVacaciones As Integer = 0

            ' This takes the newest rate row dated up to the start of the period.
            ' With no row, every rate stays zero and so does every share.
            rsPorcIMSS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & oPeriodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' Retiro, cvp and APINF fall back to 0 when null. The other columns are converted
            ' directly, so a null in one of them raises an exception, which goes to the message
            ' box.
            If rsPorcIMSS.Length > 0 Then
                rPorcIMSS = rsPorcIMSS(0)
                nPorcCuotaFija = rPorcIMSS("cfp")
                nPorcCFB = rPorcIMSS("cpp")
                nPorcGastosMedicosPens = rPorcIMSS("pdp")
                nPorcPrestaDerechoPago = rPorcIMSS("crpp")
                nPorcCesantiaVejez = rPorcIMSS("ivp")
                nPorcGuarderias = rPorcIMSS("guard")
                nPorcAportacionInfonavit = rPorcIMSS("ivst")
                nRetiro = IIf(Not IsDBNull(rPorcIMSS("retiro")), rPorcIMSS("retiro"), 0)

                nCuotaAportInfonavit = IIf(Not IsDBNull(rPorcIMSS("cvp")), rPorcIMSS("cvp"), 0)

                nPorcCuotaProfesionales = IIf(Not IsDBNull(rPorcIMSS("APINF")), rPorcIMSS("APINF"), 0)
            End If

            ' Absence days other than incapacity are DAUS minus DINCAP, so DAUS is expected to
            ' include DINCAP. CInt rounds halves to the nearest even number.
            nDiasInsdentes = CInt(oConceptos.Item("DAUS").Total - oConceptos.Item("DINCAP").Total)
            nIncapacidad = CInt(oConceptos.Item("DINCAP").Total)

            ' Takes the risk percentage from the first employer-registration row for the worker,
            ' using the key untrimmed. With no row the risk is 0.
            rsRiesgos = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rsRiesgos.Length > 0 Then
                rPorcIMSS = rsRiesgos(0)
                nRiesgo = rPorcIMSS("RIESGO_TRABAJO")
            Else
                nRiesgo = 0
            End If

            ' The day base is the period days, plus one for a category starting with "S", plus
            ' vacation days, minus incapacity days. Example: a minimum wage of 100, 15 days,
            ' category "Q", 1 incapacity day and a rate of 20 give 100 × 14 × 0.20 = 280.
            nCuotaFija = nSalarioMinimoDf * ((oPeriodo.Dias + nSalarioBase + nDiasVacaciones) - (nIncapacidad)) * (nPorcCuotaFija / 100)

            ' Charges only the part of the integrated salary above 3 minimum wages.
            If mTRABAJADOR.SueldoIntegrado > nSueldoMinimoVeces3 Then
                nCuotaProfesionales = (mTRABAJADOR.SueldoIntegrado - nSueldoMinimoVeces3) * ((oPeriodo.Dias + nSalarioBase + nDiasVacaciones) - (nIncapacidad)) * (nPorcCFB / 100)
            Else
                nCuotaProfesionales = 0
            End If
            nCFB = mTRABAJADOR.SueldoIntegrado * ((oPeriodo.Dias + nSalarioBase + nDiasVacaciones) - (nIncapacidad)) * (nPorcGastosMedicosPens / 100)

            nPrestaDerechoPago = mTRABAJADOR.SueldoIntegrado * ((oPeriodo.Dias + nSalarioBase + nDiasVacaciones) - (nIncapacidad)) * (nPorcPrestaDerechoPago / 100)

            ' From the risk share on, the other absence days are subtracted from the day base as
            ' well.
            nGastosMedicosPen1 = mTRABAJADOR.SueldoIntegrado * ((oPeriodo.Dias + nSalarioBase + nDiasVacaciones) - (nIncapacidad + nDiasInsdentes)) * (nRiesgo / 100)

            ' At or above 25 minimum wages, the salary base becomes SalarioMinimoDf times
            ' nPorcAportacionInfonavit instead of the integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= nSueldoMinimoVeces25 Then
                nCesantiaVejez = nSalarioMinimoDf * nPorcAportacionInfonavit * ((oPeriodo.Dias + nSalarioBase) - (nIncapacidad + nDiasInsdentes)) * (nPorcCesantiaVejez / 100)
            Else
                nCesantiaVejez = mTRABAJADOR.SueldoIntegrado * ((oPeriodo.Dias + nSalarioBase + nDiasVacaciones) - (nIncapacidad + nDiasInsdentes)) * (nPorcCesantiaVejez / 100)
            End If
            nGuarderias = mTRABAJADOR.SueldoIntegrado * ((oPeriodo.Dias + nSalarioBase + nDiasVacaciones) - (nIncapacidad + nDiasInsdentes)) * (nPorcGuarderias / 100)

            If mTRABAJADOR.SueldoIntegrado >= nSueldoMinimoVeces25 Then
                nVejez4 = nSalarioMinimoDf * nPorcAportacionInfonavit * ((oPeriodo.Dias + nSalarioBase + nDiasVacaciones) - (nIncapacidad + nDiasInsdentes)) * (nCuotaAportInfonavit / 100)
                ' This amount counts days as DNOM plus SEPD plus DPEND rather than period days.
                nAportacionInfonavit = nSalarioMinimoDf * nPorcAportacionInfonavit * (oConceptos.Item("DNOM").Total + oConceptos.Item("SEPD").Total + oConceptos.Item("DPEND").Total + nDiasVacaciones) * (nPorcCuotaProfesionales / 100)
            Else
                nVejez4 = mTRABAJADOR.SueldoIntegrado * ((oPeriodo.Dias + nSalarioBase + nDiasVacaciones) - (nIncapacidad + nDiasInsdentes)) * (nCuotaAportInfonavit / 100)
                nAportacionInfonavit = mTRABAJADOR.SueldoIntegrado * (oConceptos.Item("DNOM").Total + oConceptos.Item("SEPD").Total + oConceptos.Item("DPEND").Total + nDiasVacaciones) * (nPorcCuotaProfesionales / 100)
            End If
            ' PIMSP is the sum of the eight shares, including the two stored separately as PROIV
            ' and PROCV.
            oConceptos.Item("PROIV").Total = nCesantiaVejez
            oConceptos.Item("PROCV").Total = nVejez4
            oConceptos.Item("PIMSP").Total = nCuotaFija + nCuotaProfesionales + nCFB + nPrestaDerechoPago + nGastosMedicosPen1 + nCesantiaVejez + nGuarderias + nVejez4
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes PINFP as the integrated salary times the day count times 0.05. The day count is
    ''' period days, plus one for a category starting with "S", plus a possible extra trust day,
    ''' minus DAUS.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim nSalarioBase As Integer = IIf(Mid(oPeriodo.Categoria, 1, 1) = "S", 1, 0)
            Dim nDiasMes As Integer = DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            Dim nConfianza As Integer = 0
            ' The extra day applies only when all of these hold: a 31-day month, a category
            ' starting with "Q", a month-end period, a worker type starting with "C", and
            ' PagoConfianza enabled.
            If nDiasMes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin = True _
                And Mid(oTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                nConfianza = 1
            End If

            Dim nDiasTrasp As Integer = CInt(oConceptos.Item("DAUS").Total)
            ' Example: an integrated salary of 500, 15 days, the trust day and DAUS 0 give 500 ×
            ' 16 × 0.05 = 400.
            oConceptos.Item("PINFP").Total = (oTrabajador.SueldoIntegrado * ((oPeriodo.Dias + nSalarioBase + nConfianza) - (nDiasTrasp))) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the aguinaldo provision from the yearly aguinaldo days found for the worker type
    ''' and seniority. The days are scaled by 365 and multiplied by the paid days and the daily
    ''' salary. The trust-day rule is the same as in the INFONAVIT provision.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim nSalarioBase As Integer = IIf(Mid(oPeriodo.Categoria, 1, 1) = "S", 1, 0)
            Dim nDiasMes As Integer = DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            Dim nConfianza As Integer = 0

            If nDiasMes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin = True _
                And Mid(oTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                nConfianza = 1
            End If

            ' Completed years of service up to the period end, plus one. The first year of
            ' service therefore counts as 1 until the first anniversary.
            Dim nAños As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Obtener los días de aguinaldo 
            Dim rsTipoINtegra() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & nAños & "'")

            Dim nAguinaldoDiasSueldo As Integer
            Dim nCalculoAguinaldo As Double
            ' With no matching type and seniority row, the calculation stays 0 and AGUI is set to
            ' 0.
            If rsTipoINtegra.Length > 0 Then
                ' The dias_aguinaldo value is stored as an Integer.
                nAguinaldoDiasSueldo = rsTipoINtegra(0)("dias_aguinaldo")
                ' Example: 15 aguinaldo days, DNOM 12, SEPD 2, DPEND 0, no trust day and a daily
                ' salary of 300 give 15/365 × 14 × 300 ≈ 172.60.
                nCalculoAguinaldo = (nAguinaldoDiasSueldo / 365.0) * (oConceptos.Item("DNOM").Total + oConceptos.Item("SEPD").Total + oConceptos.Item("DPEND").Total + nConfianza) * mTRABAJADOR.SueldoDiario
            End If
            oConceptos.Item("AGUI").Total = nCalculoAguinaldo


        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

End Class
