' Computes payroll concepts for one worker in one period and writes each result into the Total of
' a concept in the shared collection; none of the functions returns a value. Provisions, net-pay
' and exemption concepts honour a captured override, where the first nonzero of Cap1, Cap2 and
' Cap3 wins. Otherwise they derive a value from day counts, wages, the shared dbTIPOSINTEGRACION
' table and gPARAMS02. The aggregate concepts PERC, DEDU, EXEN and PGR1-3 sum over every concept,
' so they must run after the concepts they add up, and CHEQ, CHEQ1, TOTA and TARJ must run after
' PERC and DEDU. Any exception is caught and shown in a message box, and the target Total keeps
' whatever it held before the failing step.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO


#Region " PROVISIONES TRIMESTRALES "

    ''' <summary>
    ''' Infonavit provision. The base is the paid days DVIG + DICG + DVAC + DPEND, the same day base
    ''' every provision in this region uses.
    ''' </summary>
    Public Function c_PINFP_ProvisionInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim crPINFP As CLS_CONCEPTO = mCONCEPTOS.Item("PINFP")
            Dim nDIASTOTAIMSS As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            Dim nDIASVACACIONES As Integer = mCONCEPTOS.Item("DVAC").Total
            Dim nDIASPENDIENTES As Integer = mCONCEPTOS.Item("DPEND").Total
            Dim DINCAP As Integer = mCONCEPTOS.Item("DINCAP").Total
            Dim DIASM As Integer = mCONCEPTOS.Item("DIASM").Total
            Dim DIAST As Integer = mCONCEPTOS.Item("DIAST").Total
            Dim DAUS As Integer = mCONCEPTOS.Item("DAUS").Total
            ' A captured concept takes its first nonzero capture. If all three captures are zero
            ' it is forced to 0 and does not fall back to the formula.
            If crPINFP.Capturado Then
                If crPINFP.Cap1 <> 0 Then
                    crPINFP.Total = crPINFP.Cap1
                ElseIf crPINFP.Cap2 <> 0 Then
                    crPINFP.Total = crPINFP.Cap2
                ElseIf crPINFP.Cap3 <> 0 Then
                    crPINFP.Total = crPINFP.Cap3
                Else
                    crPINFP.Total = 0
                End If
            Else
                ' The provision is 5% of the integrated wage times the base days. For example,
                ' SueldoIntegrado 300 with 15 base days gives 300 * 15 * 0.05 = 225.
                crPINFP.Total = mTRABAJADOR.SueldoIntegrado * (nDIASTOTAIMSS + nDIASVACACIONES + nDIASPENDIENTES) * 0.05
            End If
        Catch ex As Exception
            MessageBox.Show("c_PINFP_ProvisionInfonavit : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Christmas bonus provision written to PROAG. The yearly bonus days come from the integration
    ''' table row matching the worker type and seniority, and they are prorated over 365 days
    ''' against the base days at the daily wage.
    ''' </summary>
    Public Function c_PROAG_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim crPROAG As CLS_CONCEPTO = mCONCEPTOS.Item("PROAG")
            Dim nDIASTOTAIMSS As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            Dim nDIASVACACIONES As Integer = mCONCEPTOS.Item("DVAC").Total
            Dim nDIASPENDIENTES As Integer = mCONCEPTOS.Item("DPEND").Total
            Dim DINCAP As Integer = mCONCEPTOS.Item("DINCAP").Total
            Dim DIASM As Integer = mCONCEPTOS.Item("DIASM").Total
            Dim DIAST As Integer = mCONCEPTOS.Item("DIAST").Total
            Dim DAUS As Integer = mCONCEPTOS.Item("DAUS").Total
            If crPROAG.Capturado Then
                If crPROAG.Cap1 <> 0 Then
                    crPROAG.Total = crPROAG.Cap1
                ElseIf crPROAG.Cap2 <> 0 Then
                    crPROAG.Total = crPROAG.Cap2
                ElseIf crPROAG.Cap3 <> 0 Then
                    crPROAG.Total = crPROAG.Cap3
                Else
                    crPROAG.Total = 0
                End If
            Else
                ' Completed years at the period end, plus 1. Someone hired in December whose period
                ' ends the next January gets a factor of 1.
                Dim nANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim nDIASAGUINALDO As Integer
                Dim dblPROVISIONAGUINALDO As Double
                ' Single quotes in the worker type are doubled so they cannot end the filter
                ' literal early. When several rows match, only the first one is used.
                Dim drTIPOS As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & nANTIGUEDAD & "'")
                If drTIPOS.Length > 0 Then
                    nDIASAGUINALDO = drTIPOS(0).Item("dias_aguinaldo")
                    ' For example, 15 bonus days, 15 base days and SueldoDiario 400 give 15 / 365
                    ' * 15 * 400 ≈ 246.58. The division is floating-point, so small day counts are
                    ' not truncated to zero.
                    dblPROVISIONAGUINALDO = (nDIASAGUINALDO / 365) * (nDIASTOTAIMSS + nDIASVACACIONES + nDIASPENDIENTES) * mTRABAJADOR.SueldoDiario
                End If
                ' If no table row matches, the Double still holds its default of 0, so the concept
                ' is set to 0 rather than left unchanged.
                crPROAG.Total = dblPROVISIONAGUINALDO
            End If
        Catch ex As Exception
            MessageBox.Show("c_PROAG_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same calculation as c_PROAG_ProvisionAguinaldo, including the capture rule and the
    ''' zero-on-no-match result, but the result goes to the AGUI concept.
    ''' </summary>
    Public Function c_AGUI_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim crAGUI As CLS_CONCEPTO = mCONCEPTOS.Item("AGUI")
            Dim nDIASTOTAIMSS As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            Dim nDIASVACACIONES As Integer = mCONCEPTOS.Item("DVAC").Total
            Dim nDIASPENDIENTES As Integer = mCONCEPTOS.Item("DPEND").Total
            Dim DINCAP As Integer = mCONCEPTOS.Item("DINCAP").Total
            Dim DIASM As Integer = mCONCEPTOS.Item("DIASM").Total
            Dim DIAST As Integer = mCONCEPTOS.Item("DIAST").Total
            Dim DAUS As Integer = mCONCEPTOS.Item("DAUS").Total
            If crAGUI.Capturado Then
                If crAGUI.Cap1 <> 0 Then
                    crAGUI.Total = crAGUI.Cap1
                ElseIf crAGUI.Cap2 <> 0 Then
                    crAGUI.Total = crAGUI.Cap2
                ElseIf crAGUI.Cap3 <> 0 Then
                    crAGUI.Total = crAGUI.Cap3
                Else
                    crAGUI.Total = 0
                End If
            Else
                ' Seniority is the completed years at the period end plus 1, matching the
                ' integration table rows in the same way as for PROAG.
                Dim nANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim nDIASAGUINALDO As Integer
                Dim dblPROVISIONAGUINALDO As Double
                Dim drTIPOS As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & nANTIGUEDAD & "'")
                If drTIPOS.Length > 0 Then
                    nDIASAGUINALDO = drTIPOS(0).Item("dias_aguinaldo")
                    dblPROVISIONAGUINALDO = (nDIASAGUINALDO / 365) * (nDIASTOTAIMSS + nDIASVACACIONES + nDIASPENDIENTES) * mTRABAJADOR.SueldoDiario
                End If
                crAGUI.Total = dblPROVISIONAGUINALDO
            End If
        Catch ex As Exception
            MessageBox.Show("c_AGUI_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision. The days come from the table column dias_vacaciones, not from the DVAC
    ''' day count, which only feeds the base days.
    ''' </summary>
    Public Function c_PVAC_ProvisionVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim crPVAC As CLS_CONCEPTO = mCONCEPTOS.Item("PVAC")
            Dim nDIASTOTAIMSS As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            Dim nDIASVACACIONES As Integer = mCONCEPTOS.Item("DVAC").Total
            Dim nDIASPENDIENTES As Integer = mCONCEPTOS.Item("DPEND").Total
            Dim DINCAP As Integer = mCONCEPTOS.Item("DINCAP").Total
            Dim DIASM As Integer = mCONCEPTOS.Item("DIASM").Total
            Dim DIAST As Integer = mCONCEPTOS.Item("DIAST").Total
            Dim DAUS As Integer = mCONCEPTOS.Item("DAUS").Total
            If crPVAC.Capturado Then
                If crPVAC.Cap1 <> 0 Then
                    crPVAC.Total = crPVAC.Cap1
                ElseIf crPVAC.Cap2 <> 0 Then
                    crPVAC.Total = crPVAC.Cap2
                ElseIf crPVAC.Cap3 <> 0 Then
                    crPVAC.Total = crPVAC.Cap3
                Else
                    crPVAC.Total = 0
                End If
            Else
                Dim nANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Kept apart from nDIASVACACIONES because that variable already holds the DVAC day
                ' count used in the base.
                Dim nDIASVACACIONES2 As Integer
                Dim dblPROVISIONVACACIONES As Double
                Dim drTIPOS As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & nANTIGUEDAD & "'")
                If drTIPOS.Length > 0 Then
                    nDIASVACACIONES2 = drTIPOS(0).Item("dias_vacaciones")
                    ' For example, 12 vacation days, 15 base days and SueldoDiario 400 give 12 /
                    ' 365 * 15 * 400 ≈ 197.26. No matching row leaves 0.
                    dblPROVISIONVACACIONES = (nDIASVACACIONES2 / 365) * (nDIASTOTAIMSS + nDIASVACACIONES + nDIASPENDIENTES) * mTRABAJADOR.SueldoDiario
                End If
                crPVAC.Total = dblPROVISIONVACACIONES
            End If
        Catch ex As Exception
            MessageBox.Show("c_PVAC_ProvisionVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium provision. It is the vacation provision scaled by the porcentaje_prima
    ''' column, read as a percentage.
    ''' </summary>
    Public Function c_PROPV_ProvisionPrimaVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim crPROPV As CLS_CONCEPTO = mCONCEPTOS.Item("PROPV")
            Dim nDIASTOTAIMSS As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            Dim nDIASVACACIONES As Integer = mCONCEPTOS.Item("DVAC").Total
            Dim nDIASPENDIENTES As Integer = mCONCEPTOS.Item("DPEND").Total
            Dim DINCAP As Integer = mCONCEPTOS.Item("DINCAP").Total
            Dim DIASM As Integer = mCONCEPTOS.Item("DIASM").Total
            Dim DIAST As Integer = mCONCEPTOS.Item("DIAST").Total
            Dim DAUS As Integer = mCONCEPTOS.Item("DAUS").Total
            If crPROPV.Capturado Then
                If crPROPV.Cap1 <> 0 Then
                    crPROPV.Total = crPROPV.Cap1
                ElseIf crPROPV.Cap2 <> 0 Then
                    crPROPV.Total = crPROPV.Cap2
                ElseIf crPROPV.Cap3 <> 0 Then
                    crPROPV.Total = crPROPV.Cap3
                Else
                    crPROPV.Total = 0
                End If
            Else
                Dim nANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim nDIASVACACIONES2 As Integer
                Dim dblPROPORCIONPRIMA As Double
                Dim dblPROVISIONPRIMAVACACIONES As Double
                Dim drTIPOS As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & nANTIGUEDAD & "'")
                If drTIPOS.Length > 0 Then
                    nDIASVACACIONES2 = drTIPOS(0).Item("dias_vacaciones")
                    dblPROPORCIONPRIMA = drTIPOS(0).Item("porcentaje_prima")
                    ' For example, 12 vacation days, 15 base days, daily wage 400 and
                    ' porcentaje_prima 25 give 197.26 * 0.25 ≈ 49.32.
                    dblPROVISIONPRIMAVACACIONES = (nDIASVACACIONES2 / 365) * (nDIASTOTAIMSS + nDIASVACACIONES + nDIASPENDIENTES) * mTRABAJADOR.SueldoDiario * (dblPROPORCIONPRIMA / 100)
                End If
                crPROPV.Total = dblPROVISIONPRIMAVACACIONES
            End If
        Catch ex As Exception
            MessageBox.Show("c_PROPV_ProvisionPrimaVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision. It follows the same pattern as the Infonavit provision, at 2% of the
    ''' integrated wage.
    ''' </summary>
    Public Function c_SAR_ProvisionSAR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim crSAR As CLS_CONCEPTO = mCONCEPTOS.Item("SAR")
            Dim nDIASTOTAIMSS As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
            Dim nDIASVACACIONES As Integer = mCONCEPTOS.Item("DVAC").Total
            Dim nDIASPENDIENTES As Integer = mCONCEPTOS.Item("DPEND").Total
            Dim DINCAP As Integer = mCONCEPTOS.Item("DINCAP").Total
            Dim DIASM As Integer = mCONCEPTOS.Item("DIASM").Total
            Dim DIAST As Integer = mCONCEPTOS.Item("DIAST").Total
            Dim DAUS As Integer = mCONCEPTOS.Item("DAUS").Total
            If crSAR.Capturado Then
                If crSAR.Cap1 <> 0 Then
                    crSAR.Total = crSAR.Cap1
                ElseIf crSAR.Cap2 <> 0 Then
                    crSAR.Total = crSAR.Cap2
                ElseIf crSAR.Cap3 <> 0 Then
                    crSAR.Total = crSAR.Cap3
                Else
                    crSAR.Total = 0
                End If
            Else
                ' For example, SueldoIntegrado 300 with 15 base days gives 300 * 15 * 0.02 = 90.
                crSAR.Total = mTRABAJADOR.SueldoIntegrado * (nDIASTOTAIMSS + nDIASVACACIONES + nDIASPENDIENTES) * 0.02
            End If
        Catch ex As Exception
            MessageBox.Show("c_SAR_ProvisionSAR : " & ex.Message)
        End Try
    End Function

#End Region

#Region " PERCEPCIONES "

    ''' <summary>
    ''' Totals perceptions. PERC adds every concept of type P flagged Totaliza, and NOGR adds every
    ''' type P concept of class AJUSTE. A concept that meets both conditions is counted in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both totals are reset before the loop so that running the calculation again does not
            ' add onto the previous result.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            Dim CRCon As CLS_CONCEPTO
            ' The loop reads each concept's current Total, so the perceptions must already be
            ' calculated when this runs.
            For Each CRCon In mCONCEPTOS
                If CRCon.TipoConcepto.Trim = "P" And CRCon.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += CRCon.Total
                End If
                If CRCon.TipoConcepto.Trim = "P" And CRCon.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += CRCon.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " DEDUCCIONES "

    ''' <summary>
    ''' Totals deductions. DEDU is the sum of every concept of type D flagged Totaliza, and it is
    ''' reset first so repeated runs do not accumulate.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            Dim CRCon As CLS_CONCEPTO
            For Each CRCon In mCONCEPTOS
                If CRCon.TipoConcepto.Trim = "D" And CRCon.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += CRCon.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " OTROS CONCEPTOS "

    ''' <summary>
    ''' Net pay for card or cheque workers. It is declared Overridable, so a derived class can
    ''' replace how CHEQ is computed.
    ''' </summary>
    Public Overridable Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("CHEQ").Capturado Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    Else
                        ' Reached only when all three captures are zero, so this assigns 0.
                        If .Item("CHEQ").Cap1 = 0 Then
                            .Item("CHEQ").Total = .Item("CHEQ").Cap1
                        End If
                    End If
                Else
                    ' Payment type is compared after trimming and uppercasing, so " tarjeta " also
                    ' matches. For any other payment type, CHEQ keeps its previous Total.
                    If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                        ' Net pay is PERC - DEDU. For example, 5000 - 1200 = 3800. Because of
                        ' this, PERC and DEDU must be computed first.
                        .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay for card or cheque workers, with no capture override. Instead of DEDU it subtracts
    ''' only concepts 51, 59, 65 and REDO.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                With mCONCEPTOS
                    ' For example, PERC 5000 with 51 = 300, 59 = 200, 65 = 0 and REDO = 0.40 gives
                    ' 5000 - 500.40 = 4499.60.
                    .Item("CHEQ1").Total = .Item("PERC").Total - _
                                           (.Item("51").Total + _
                                            .Item("59").Total + _
                                            .Item("65").Total + _
                                            .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash net pay. It mirrors c_CHEQ_NOMINA_ELECTRONICA_, but it applies only when the payment
    ''' type is EFECTIVO, and it writes TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("TOTA").Capturado Then
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    Else
                        ' Reached only when all three captures are zero, so TOTA becomes 0.
                        If .Item("TOTA").Cap1 = 0 Then
                            .Item("TOTA").Total = .Item("TOTA").Cap1
                        End If
                    End If
                Else
                    ' For any payment type other than cash, TOTA keeps its previous Total.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes net pay to exactly one of TARJ, CHEQ or TOTA according to the payment type. Captures
    ''' are ignored.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net amount is taken before the resets. PERC and DEDU are not among the
                ' concepts reset, so they are read intact.
                Dim mTotal As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three targets are cleared first. An unrecognised payment type therefore
                ' leaves all of them at 0, and a type change between runs cannot leave a stale
                ' amount in the old target.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTotal
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        .Item("CHEQ").Total = mTotal
                    Else
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            .Item("TOTA").Total = mTotal
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " EXENTOS "

    ''' <summary>
    ''' Sums the Exento part of every perception whose Total is nonzero. Concept 49 is always
    ''' included, whatever its type or Total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim nTotalExento As Double = 0
            For Each mConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' Both tests sit in one Or condition, so a concept that is a nonzero perception
                ' and also has key 49 is counted only once.
                If (mConcepto.TipoConcepto.Trim = "P" And mConcepto.Total <> 0) Or _
                    mConcepto.Clave.Trim = "49" Then
                    nTotalExento += mConcepto.Exento
                End If
            Next
            ' EXEN is overwritten, not accumulated, so this can run repeatedly. It must run after
            ' the perceptions have their Exento values.
            mCONCEPTOS.Item("EXEN").Total = nTotalExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part and a non-deductible part, using FactorSubcidio as a
    ''' percentage. It depends on c_EXEN_EXENTOS_NOMINA_ having run first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When the factor is 0, EXDED and EXNDE are not touched and keep their earlier
                ' Totals.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim dblFactor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim dblEXDED As Double = .Item("EXEN").Total * dblFactor
                    ' For example, EXEN 1000 with factor 30 gives EXDED 300 and EXNDE 700. The two
                    ' parts always add back to EXEN.
                    Dim dblEXNDE As Double = .Item("EXEN").Total - dblEXDED
                    .Item("EXDED").Total = dblEXDED
                    .Item("EXNDE").Total = dblEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " GRAVADOS "

    ''' <summary>
    ''' Groups the Gravado amount of every concept by its Reglamento base into PGR1, PGR2 and PGR3.
    ''' Concepts with any other Reglamento value are left out.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ImporteReglamento80UMA As Double = 0
            Dim ImporteReglamento47UMA As Double = 0
            Dim ImporteReglamento3UMA As Double = 0
            For Each mConcepto As CLS_CONCEPTO In mCONCEPTOS
                Select Case mConcepto.Reglamento
                    Case enum_ISPTBases.UMA80 : ImporteReglamento80UMA += mConcepto.Gravado
                    Case enum_ISPTBases.UMA47 : ImporteReglamento47UMA += mConcepto.Gravado
                    Case enum_ISPTBases.UMA3 : ImporteReglamento3UMA += mConcepto.Gravado
                End Select
            Next
            ' The three totals are assigned, not added, so earlier values in PGR1-3 are replaced
            ' on every run.
            mCONCEPTOS.Item("PGR1").Total = ImporteReglamento80UMA
            mCONCEPTOS.Item("PGR2").Total = ImporteReglamento47UMA
            mCONCEPTOS.Item("PGR3").Total = ImporteReglamento3UMA
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
