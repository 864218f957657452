' Calculates provisions (aguinaldo, vacations, vacation premium, SAR) and the payroll totals, net
' pay and tax-exempt and taxable amounts for one worker in one period. Each public method takes
' the worker, the period and the concept collection, reads the Total of concepts looked up by key
' and writes its results back into other concepts' Total, returning nothing. The methods share
' data only through that collection, so call order matters: PERC and DEDU must run before CHEQ,
' CHEQ1, TOTA and CHEQ2, and EXEN must run before EXEN_DEDUCIBLE. Each method catches its own
' exceptions and shows them in a message box, so a failure stops only that method, leaving any
' totals it had not yet written as they were.
Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Writes the aguinaldo provision into AGUI. A captured value wins over the formula: the first
    ''' nonzero of Cap1, Cap2 and Cap3 is used, or 0 if all three are zero.
    ''' </summary>
    Public Function c_AGUI_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lANTIGUEDAD As Integer
        Dim lDIAS_AGUINALDO, lDIAS_VAC As Integer
        Dim lDIAS_VIG, lDIAS_ACUM As Integer
        Dim lDIAS_PEND As Integer
        Dim lDIAS_MOV As Integer
        Dim lDIAS_INC As Integer
        Dim lDIAS_AUS As Integer
        Dim lAGUI As Double
        Dim lConAgui As CLS_CONCEPTO
        Dim lrowTIPOINTEG() As DataRow

        ' CALCULO DE ANTIGUEDAD
        Try
            lConAgui = mCONCEPTOS.Item("AGUI")

            ' The provision base is DVIG + DICG + DVAC + DPEND; the other day counts read here do
            ' not enter the aguinaldo formula.
            lDIAS_VIG = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            lDIAS_ACUM = mCONCEPTOS.Item("DVAC").Total
            lDIAS_PEND = mCONCEPTOS.Item("DPEND").Total
            lDIAS_INC = mCONCEPTOS.Item("DINCAP").Total
            lDIAS_MOV = mCONCEPTOS.Item("DIASM").Total
            lDIAS_AUS = mCONCEPTOS.Item("DIAST").Total
            lDIAS_VAC = mCONCEPTOS.Item("DAUS").Total

            If lConAgui.Capturado Then

                If lConAgui.Cap1 <> 0 Then
                    lConAgui.Total = lConAgui.Cap1
                ElseIf lConAgui.Cap2 <> 0 Then
                    lConAgui.Total = lConAgui.Cap2
                ElseIf lConAgui.Cap3 <> 0 Then
                    lConAgui.Total = lConAgui.Cap3
                Else
                    lConAgui.Total = 0
                End If
            Else

                ' Seniority counts full years worked up to the period end, and the + 1 makes the
                ' year in progress count. Someone hired in December whose period ends the next
                ' January gets 0 + 1 = 1.
                lANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                ' DataTable.Select returns the rows whose CLAVE_FACTOR equals the trimmed worker
                ' type and whose antiguedad equals the computed seniority; only the first matching
                ' row is read.
                lrowTIPOINTEG = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lANTIGUEDAD & "'")

                ' With no matching row lAGUI keeps its initial 0, so AGUI ends as 0 rather than
                ' keeping an older value.
                If lrowTIPOINTEG.Length > 0 Then

                    lDIAS_AGUINALDO = lrowTIPOINTEG(0).Item("dias_aguinaldo")
                    ' VB's / operator always divides in floating point, so 15 / 365 is not
                    ' truncated to 0. Example: 15 aguinaldo days, 15 base days, daily salary 200
                    ' gives 15 / 365 * 15 * 200 ≈ 123.29.
                    lAGUI = (lDIAS_AGUINALDO / 365) * (lDIAS_VIG + lDIAS_ACUM + lDIAS_PEND) * mTRABAJADOR.SueldoDiario

                End If

                lConAgui.Total = lAGUI
            End If


        Catch ex As System.Exception
            ' The error is only displayed; AGUI keeps whatever Total it had when the exception was
            ' thrown.
            MessageBox.Show("c_AGUI_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the vacation provision into PVAC using the same capture override, seniority lookup
    ''' and day base as the aguinaldo provision, but with the row's dias_vacaciones.
    ''' </summary>
    Public Function c_PVAC_ProvisionVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lANTIGUEDAD As Integer
        Dim lDIAS_AGUINALDO, lDIAS_VAC As Integer
        Dim lDIAS_VIG, lDIAS_ACUM As Integer
        Dim lDIAS_PEND As Integer
        Dim lDIAS_MOV As Integer
        Dim lDIAS_INC, lDIAS_AUS As Integer
        Dim lAGUI As Double
        Dim lConAgui As CLS_CONCEPTO
        Dim lrowTIPOINTEG() As DataRow

        ' CALCULO DE ANTIGUEDAD
        Try
            lConAgui = mCONCEPTOS.Item("PVAC")

            lDIAS_VIG = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            lDIAS_ACUM = mCONCEPTOS.Item("DVAC").Total
            lDIAS_PEND = mCONCEPTOS.Item("DPEND").Total
            lDIAS_INC = mCONCEPTOS.Item("DINCAP").Total
            lDIAS_MOV = mCONCEPTOS.Item("DIASM").Total
            lDIAS_AUS = mCONCEPTOS.Item("DIAST").Total
            lDIAS_AGUINALDO = mCONCEPTOS.Item("DAUS").Total

            If lConAgui.Capturado Then

                If lConAgui.Cap1 <> 0 Then
                    lConAgui.Total = lConAgui.Cap1
                ElseIf lConAgui.Cap2 <> 0 Then
                    lConAgui.Total = lConAgui.Cap2
                ElseIf lConAgui.Cap3 <> 0 Then
                    lConAgui.Total = lConAgui.Cap3
                Else
                    lConAgui.Total = 0
                End If
            Else

                lANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                lrowTIPOINTEG = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lANTIGUEDAD & "'")

                If lrowTIPOINTEG.Length > 0 Then

                    lDIAS_VAC = lrowTIPOINTEG(0).Item("dias_vacaciones")
                    ' Example: 12 vacation days, 15 base days, daily salary 200 gives 12 / 365 *
                    ' 15 * 200 ≈ 98.63; no matching row leaves 0.
                    lAGUI = (lDIAS_VAC / 365) * (lDIAS_VIG + lDIAS_ACUM + lDIAS_PEND) * mTRABAJADOR.SueldoDiario

                End If

                lConAgui.Total = lAGUI
            End If


        Catch ex As System.Exception
            MessageBox.Show("c_PVAC_ProvisionVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes the vacation-premium provision into PROPV: the vacation provision formula scaled by
    ''' the row's porcentaje_prima.
    ''' </summary>
    Public Function c_PROPV_ProvisionPrimaVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lANTIGUEDAD As Integer
        Dim lDIAS_AGUINALDO, lDIAS_VAC As Integer
        Dim lDIAS_VIG, lDIAS_ACUM As Integer
        Dim lDIAS_PEND As Integer
        Dim lDIAS_MOV As Integer
        Dim lDIAS_INC, lDIAS_AUS As Integer
        Dim lPOR_PRIMA As Double
        Dim lPVACACIONES As Double
        Dim lConAgui As CLS_CONCEPTO
        Dim lrowTIPOINTEG() As DataRow

        ' CALCULO DE ANTIGUEDAD
        Try
            lConAgui = mCONCEPTOS.Item("PROPV")

            lDIAS_VIG = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            lDIAS_ACUM = mCONCEPTOS.Item("DVAC").Total
            lDIAS_PEND = mCONCEPTOS.Item("DPEND").Total
            lDIAS_INC = mCONCEPTOS.Item("DINCAP").Total
            lDIAS_MOV = mCONCEPTOS.Item("DIASM").Total
            lDIAS_AUS = mCONCEPTOS.Item("DIAST").Total
            lDIAS_AGUINALDO = mCONCEPTOS.Item("DAUS").Total

            If lConAgui.Capturado Then

                If lConAgui.Cap1 <> 0 Then
                    lConAgui.Total = lConAgui.Cap1
                ElseIf lConAgui.Cap2 <> 0 Then
                    lConAgui.Total = lConAgui.Cap2
                ElseIf lConAgui.Cap3 <> 0 Then
                    lConAgui.Total = lConAgui.Cap3
                Else
                    lConAgui.Total = 0
                End If
            Else

                lANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                lrowTIPOINTEG = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lANTIGUEDAD & "'")

                If lrowTIPOINTEG.Length > 0 Then

                    lDIAS_VAC = lrowTIPOINTEG(0).Item("dias_vacaciones")
                    ' porcentaje_prima is read as a whole percent and divided by 100 in the
                    ' formula below.
                    lPOR_PRIMA = lrowTIPOINTEG(0).Item("porcentaje_prima")

                    ' Example: 12 vacation days, 25 percent, 15 base days, daily salary 200 gives
                    ' 12 / 365 * 15 * 200 * 0.25 ≈ 24.66.
                    lPVACACIONES = (lDIAS_VAC / 365) * (lDIAS_VIG + lDIAS_ACUM + lDIAS_PEND) * mTRABAJADOR.SueldoDiario * (lPOR_PRIMA / 100)
                End If

                lConAgui.Total = lPVACACIONES

            End If

        Catch ex As System.Exception
            MessageBox.Show("c_PROPV_ProvisionPrimaVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the SAR provision, 2% of integrated salary times a day count, into SAR and adds the
    ''' same amount to PIPRCV. A captured SAR only sets SAR and leaves PIPRCV unchanged.
    ''' </summary>
    Public Function c_SAR_ProvisionSAR(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lSAR As Double
        Dim lConSAR As CLS_CONCEPTO
        Dim lDIAS_VIG, lDIAS_ACUM As Integer
        Dim lDIAS_PEND As Integer
        Dim lDIAS_MOV As Integer
        Dim lDIAS_INC, lDIAS_AUS As Integer
        Dim lDIAS_AC_MO_AU As Integer
        Dim lDIAS_IN_MO_AU As Integer
        Dim lDIAS_INC_MOV_AUS As Integer
        Dim lDIAS_VIG_AU As Double
        Dim lDIAS_MOV_AC As Double
        Dim lDIAS_MOV_NU As Double

        Dim lSAR_Ac As Double ' Salario Anterior
        Dim lSAR_SDI As Double ' Salario sueldo diario integrado

        Try

            lConSAR = mCONCEPTOS.Item("SAR")

            lDIAS_VIG = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            lDIAS_ACUM = mCONCEPTOS.Item("DVAC").Total
            lDIAS_PEND = mCONCEPTOS.Item("DPEND").Total
            lDIAS_INC = mCONCEPTOS.Item("DINCAP").Total
            lDIAS_MOV = mCONCEPTOS.Item("DIASM").Total
            lDIAS_AUS = mCONCEPTOS.Item("DIAST").Total
            lDIAS_AC_MO_AU = mCONCEPTOS.Item("DAUS").Total
            ' DAUS plus DIPE is added to the day count in both SAR formulas below.
            lDIAS_IN_MO_AU = mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DIPE").Total
            lDIAS_INC_MOV_AUS = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total

            If lConSAR.Capturado Then

                If lConSAR.Cap1 <> 0 Then
                    lConSAR.Total = lConSAR.Cap1
                ElseIf lConSAR.Cap2 <> 0 Then
                    lConSAR.Total = lConSAR.Cap2
                ElseIf lConSAR.Cap3 <> 0 Then
                    lConSAR.Total = lConSAR.Cap3
                Else
                    lConSAR.Total = 0
                End If

            Else

                ' When concept 50 is captured, the adjusted days come from the worker's
                ' DiasTrabajados minus DVAC; otherwise they are DVIG + DICG minus the worker's
                ' incapacity and absence days.
                If mCONCEPTOS.Item("50").Capturado Then
                    lDIAS_VIG_AU = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                Else
                    lDIAS_VIG_AU = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo
                End If

                ' The adjusted days are used only when the worker had a salary movement inside the
                ' period start and end dates; the plain branch uses DVIG + DICG instead.
                If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) = True Then

                    lDIAS_MOV_AC = lDIAS_VIG_AU - mTRABAJADOR.DiasMovimiento
                    lDIAS_MOV_NU = mTRABAJADOR.DiasMovimiento
                    lSAR_Ac = mTRABAJADOR.SalarioIntegradoAnterior

                    ' The period is split at the salary change: days before it use the previous
                    ' integrated salary, days after it use the current one, and DAUS + DIPE, DVAC
                    ' and DPEND are counted once, with the current salary. Example: previous 300,
                    ' current 350, 15 adjusted days, 5 days since the change, others 0: 300 * 10 *
                    ' 0.02 + 350 * 5 * 0.02 = 60 + 35 = 95.
                    lConSAR.Total = lSAR_Ac * lDIAS_MOV_AC * 0.02
                    lSAR_SDI = mTRABAJADOR.SueldoIntegrado

                    lConSAR.Total = lConSAR.Total + (lSAR_SDI * (lDIAS_MOV_NU + lDIAS_ACUM + lDIAS_PEND + lDIAS_IN_MO_AU) * 0.02)

                    ' PIPRCV is added to, not reset here, so running this method twice in one
                    ' calculation adds the SAR amount twice.
                    mCONCEPTOS("PIPRCV").Total = mCONCEPTOS("PIPRCV").Total + lConSAR.Total
                Else

                    ' Example: integrated salary 350, DVIG + DICG 15, DVAC, DPEND, DAUS and DIPE
                    ' all 0 gives 350 * 15 * 0.02 = 105.
                    lConSAR.Total = mTRABAJADOR.SueldoIntegrado * (lDIAS_VIG + lDIAS_ACUM + lDIAS_PEND + lDIAS_IN_MO_AU) * 0.02
                    mCONCEPTOS("PIPRCV").Total = mCONCEPTOS("PIPRCV").Total + lConSAR.Total
                End If


            End If

        Catch ex As System.Exception
            MessageBox.Show("c_SAR_ProvisionSAR : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums perceptions into PERC and adjustment perceptions into NOGR over the whole concept
    ''' collection.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            ' Both totals are reset first so a recalculation does not add onto the previous run's
            ' sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' Only type P concepts flagged Totaliza enter PERC.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total = mCONCEPTOS("PERC").Total + mCONCEPTO.Total
                End If

                ' NOGR takes type P concepts whose class is AJUSTE whether or not they are flagged
                ' Totaliza, so a concept can count in both totals.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total = mCONCEPTOS("NOGR").Total + mCONCEPTO.Total
                End If
            Next

        Catch ex As System.Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums every type D concept flagged Totaliza into DEDU after resetting it to 0, the deductions
    ''' counterpart of the PERC total.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTOS("DEDU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total = mCONCEPTOS("DEDU").Total + mCONCEPTO.Total
                End If
            Next

        Catch ex As System.Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the net pay for card or cheque payment in CHEQ, either from the captured values or as
    ''' PERC - DEDU, so PERC and DEDU must already be computed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("CHEQ").Capturado Then

                If lCONCEPTOS("CHEQ").Cap1 <> 0 Then
                    lCONCEPTOS("CHEQ").Total = lCONCEPTOS("CHEQ").Cap1
                ElseIf lCONCEPTOS("CHEQ").Cap2 <> 0 Then
                    lCONCEPTOS("CHEQ").Total = lCONCEPTOS("CHEQ").Cap2
                ElseIf lCONCEPTOS("CHEQ").Cap3 <> 0 Then
                    lCONCEPTOS("CHEQ").Total = lCONCEPTOS("CHEQ").Cap3
                Else
                    ' Reached only when Cap1, Cap2 and Cap3 are all zero, so CHEQ becomes 0.
                    If lCONCEPTOS("CHEQ").Cap1 = 0 Then lCONCEPTOS("CHEQ").Total = lCONCEPTOS("CHEQ").Cap1
                End If
            Else
                ' The pay type is compared trimmed and upper-cased; for any type other than
                ' TARJETA or CHEQUE, CHEQ is left unchanged. Example: PERC 5000, DEDU 800 gives
                ' CHEQ 4200.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    lCONCEPTOS = mCONCEPTOS
                    lCONCEPTOS("CHEQ").Total = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total
                End If
            End If

        Catch ex As System.Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For card or cheque payment, CHEQ1 is PERC minus the sum of concepts 51, 59, 65 and REDO, not
    ''' minus the full DEDU. Example: PERC 5000, 51 = 300, 59 = 200, others 0 gives 4500. Other pay
    ''' types leave CHEQ1 unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lCONCEPTOS = mCONCEPTOS
                lCONCEPTOS("CHEQ1").Total = lCONCEPTOS("PERC").Total - (lCONCEPTOS("51").Total + lCONCEPTOS("59").Total + lCONCEPTOS("65").Total + lCONCEPTOS("REDO").Total)
            End If

        Catch ex As System.Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cash counterpart of the CHEQ method: TOTA takes the captured value, or PERC - DEDU when the
    ''' pay type is EFECTIVO.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("TOTA").Capturado Then

                If lCONCEPTOS("TOTA").Cap1 <> 0 Then
                    lCONCEPTOS("TOTA").Total = lCONCEPTOS("TOTA").Cap1
                ElseIf lCONCEPTOS("TOTA").Cap2 <> 0 Then
                    lCONCEPTOS("TOTA").Total = lCONCEPTOS("TOTA").Cap2
                ElseIf lCONCEPTOS("TOTA").Cap3 <> 0 Then
                    lCONCEPTOS("TOTA").Total = lCONCEPTOS("TOTA").Cap3
                Else
                    ' Reached only when all three captured values are zero, so TOTA becomes 0.
                    If lCONCEPTOS("TOTA").Cap1 = 0 Then lCONCEPTOS("TOTA").Total = lCONCEPTOS("TOTA").Cap1
                End If
            Else
                ' Workers paid by card or cheque leave TOTA unchanged here.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    lCONCEPTOS = mCONCEPTOS
                    lCONCEPTOS("TOTA").Total = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total
                End If
            End If

        Catch ex As System.Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes the net pay PERC - DEDU into exactly one of TARJ, CHEQ or TOTA by pay type, with no
    ''' capture override, replacing any value set earlier by the CHEQ or TOTA methods.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lNOMINA_DISPERSAR, lMONTO_DISPERSION As Double

        Try
            lCONCEPTOS = mCONCEPTOS
            lNOMINA_DISPERSAR = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total
            ' All three are cleared first so only the matching pay type holds the net amount; an
            ' unrecognized pay type leaves all three at 0. Example: PERC 5000, DEDU 800, TARJETA
            ' gives TARJ 4200, CHEQ 0, TOTA 0.
            lCONCEPTOS("CHEQ").Total = 0
            lCONCEPTOS("TOTA").Total = 0
            lCONCEPTOS("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                lCONCEPTOS("TARJ").Total = lNOMINA_DISPERSAR
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lCONCEPTOS("CHEQ").Total = lNOMINA_DISPERSAR
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                lCONCEPTOS("TOTA").Total = lNOMINA_DISPERSAR
            End If

        Catch ex As System.Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Totals the exempt parts of the concepts into EXEN, overwriting it each run because the sum
    ''' starts from a local 0.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As CLS_CONCEPTO
        Dim lEXEN As Double

        Try

            lEXEN = 0

            ' A concept counts when it is a type P with a nonzero Total, or when its key is 49
            ' regardless of type or total.
            For Each mCONCEPTO In mCONCEPTOS
                '-
                '-  VERIFICAR EXENTOS QUE DEBAN APARECER EN PERCEPCIONES
                '-
                If ((mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or (mCONCEPTO.Clave.Trim = "49")) Then
                    lEXEN = lEXEN + mCONCEPTO.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = lEXEN

        Catch ex As System.Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part EXDED and a non-deductible remainder EXNDE using
    ''' FactorSubcidio as a percent, so EXEN must be computed first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lCONCEPTOS = mCONCEPTOS
            ' Calcular parte deducible e indeducible segun % de smg
            Dim lpCTE_SMG As Double
            Dim lMONTO_CTE_SMG As Double
            Dim lNO_DEDU1 As Double
            Dim lDEDU As Double

            ' With a factor of 0, EXDED and EXNDE are not touched and keep their previous totals.
            If gPARAMS02.FactorSubcidio <> 0 Then
                lpCTE_SMG = gPARAMS02.FactorSubcidio / 100
                ' Example: EXEN 1000 and factor 53 give EXDED 530 and EXNDE 470; the two parts
                ' always add back to EXEN.
                lMONTO_CTE_SMG = lCONCEPTOS("EXEN").Total * lpCTE_SMG
                lNO_DEDU1 = lCONCEPTOS("EXEN").Total - lMONTO_CTE_SMG
                lCONCEPTOS("EXDED").Total = lMONTO_CTE_SMG
                lCONCEPTOS("EXNDE").Total = lNO_DEDU1
            End If

        Catch ex As System.Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Groups the taxable amounts of all concepts by their Reglamento value into three totals.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mCONCEPTO As CLS_CONCEPTO
        Dim lPGR1, lPGR2, lPGR3 As Double

        Try


            lPGR1 = 0
            lPGR2 = 0
            lPGR3 = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' Reglamento 80 feeds PGR1, 86 feeds PGR2 and 79 feeds PGR3; any other value is
                ' not counted anywhere.
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        lPGR1 = lPGR1 + mCONCEPTO.Gravado
                    Case 86
                        lPGR2 = lPGR2 + mCONCEPTO.Gravado
                    Case 79
                        lPGR3 = lPGR3 + mCONCEPTO.Gravado
                End Select
            Next

            ' All three totals are overwritten, including with 0 when no concept matches.
            mCONCEPTOS("PGR1").Total = lPGR1
            mCONCEPTOS("PGR2").Total = lPGR2
            mCONCEPTOS("PGR3").Total = lPGR3

        Catch ex As System.Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the payroll tax base amount 2%SN from the perceptions listed in the Conceptos2pSn
    ''' parameter.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As CLS_CONCEPTO
        Dim lConceptos As String


        Try

            ' Reset to 0 first because the loop below adds onto it.
            mCONCEPTOS("2%SN").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' The key is matched between commas, so only a whole key in Conceptos2pSn counts.
                lConceptos = mCONCEPTO.Clave.Trim & ","

                ' Spaces are stripped from the list and commas put on both ends, so a list "1, 5"
                ' becomes ",1,5," and matches key 1 but not key 15. The concept must also be a
                ' type P flagged Totaliza with a nonzero Total.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & lConceptos) And (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0) And mCONCEPTO.Totaliza Then
                    ' The parameter multiplies each Total as stored, with no division by 100,
                    ' unlike FactorSubcidio.
                    mCONCEPTOS("2%SN").Total = mCONCEPTOS("2%SN").Total + (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next

        Catch ex As System.Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets the day concepts for a worker who is not calculated: incapacity and absence days are
    ''' stored negated, vacation days as they are, and the net pay concept for the worker's pay type
    ''' is zeroed.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Example: 3 incapacity days give DINCAP -3, and 2 absence days give DAUS -2.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad * -1
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo * -1

            ' Card and cheque payers get CHEQ cleared; every other pay type, not only EFECTIVO,
            ' gets TOTA cleared.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As System.Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

End Class
