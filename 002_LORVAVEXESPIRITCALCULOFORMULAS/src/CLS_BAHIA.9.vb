' Computes payroll concept amounts for one worker and one period: each public method takes the
' worker, the period and the concept collection, reads other concepts' Total values by key and
' writes its result into a keyed concept. The methods depend on one another through those Totals,
' so call order matters. PERC and DEDU must hold their sums before the net-payment methods (CHEQ,
' CHEQ2, CHEQ1, TOTA) read them; EXEN must be filled before EXEN_DEDUCIBLE; DAUS before SAR; and
' CHEQ before 01A adjusts concept 50. The provision methods share one lookup on dbTIPOSINTEGRACION
' by worker type and seniority, and other settings come from gPARAMS02. Every method catches its
' own exceptions and shows them in a MessageBox, so a failure mid-method can leave earlier writes
' in place and lets later methods keep running.
Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Completed years of service plus 1, so the first year of service is 1. Hired 31 Dec
            ' and period ending 2 Jan gives 1.
            Dim lAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim lDiasAguinaldo As Integer
            Dim lImporteAguinaldo As Double
            Dim lRow() As System.Data.DataRow

            ' Finds the integration row for this worker type and seniority year, doubling single
            ' quotes in the type so the filter string stays valid; seniority is compared as a
            ' quoted value.
            lRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lAntiguedad & "'")

            ' With no matching row, lImporteAguinaldo keeps its default 0, so PROAG is still
            ' written, as zero.
            If lRow.Length > 0 Then
                lDiasAguinaldo = CInt(lRow(0).Item("dias_aguinaldo"))
                ' Days per year are prorated over the days in DNOM plus DPEND. Example: 15
                ' aguinaldo days, DNOM 7, DPEND 0 and SueldoDiario 300 give 15/365 × 7 × 300 =
                ' 86.30.
                lImporteAguinaldo = (lDiasAguinaldo / 365) * (lcCONCEPTOS("DNOM").Total + lcCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            lcCONCEPTOS("PROAG").Total = lImporteAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim lDiasAguinaldo As Integer
            Dim lImporteAguinaldo As Double
            Dim lRow() As System.Data.DataRow

            ' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_; only the target
            ' concept AGUI differs.
            lRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lAntiguedad & "'")

            If lRow.Length > 0 Then
                lDiasAguinaldo = CInt(lRow(0).Item("dias_aguinaldo"))
                lImporteAguinaldo = (lDiasAguinaldo / 365) * (lcCONCEPTOS("DNOM").Total + lcCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            ' Always overwritten, so with no table row for this type and seniority AGUI becomes 0.
            lcCONCEPTOS("AGUI").Total = lImporteAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim lDiasVacaciones As Integer
            Dim lImporteVaciones As Double
            Dim lRow() As System.Data.DataRow

            ' Uses the same worker-type and seniority lookup as the aguinaldo provisions, but
            ' reads the vacation-days column instead.
            lRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lAntiguedad & "'")

            If lRow.Length > 0 Then
                lDiasVacaciones = CInt(lRow(0).Item("dias_vacaciones"))
                ' Example: 12 vacation days, DNOM 7, DPEND 0 and SueldoDiario 365 give 12/365 × 7
                ' × 365 = 84.
                lImporteVaciones = (lDiasVacaciones / 365) * (lcCONCEPTOS("DNOM").Total + lcCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            lcCONCEPTOS("PVAC").Total = lImporteVaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim lDiasVacaciones As Integer
            Dim lPorcentajePrima As Double
            Dim lImportePrimaVacaciones As Double
            Dim lRow() As System.Data.DataRow

            lRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lAntiguedad & "'")

            If lRow.Length > 0 Then
                lDiasVacaciones = CInt(lRow(0).Item("dias_vacaciones"))
                ' porcentaje_prima is stored as a whole percentage and is divided by 100 below.
                lPorcentajePrima = CDbl(lRow(0).Item("porcentaje_prima"))
                ' This is the vacation provision scaled by the premium rate. With 12 days, DNOM 7,
                ' DPEND 0, SueldoDiario 365 and 25 percent: 84 × 0.25 = 21.
                lImportePrimaVacaciones = (lDiasVacaciones / 365) * (lcCONCEPTOS("DNOM").Total + lcCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (lPorcentajePrima / 100)
            End If

            lcCONCEPTOS("PROPV").Total = lImportePrimaVacaciones

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iDAUS As Integer
            Dim lImporteSAR As Double

            ' DAUS must already hold the absence days for this period, for example as set by
            ' c_NO_CALCULADO_INCAPACITADO.
            iDAUS = lcCONCEPTOS("DAUS").Total
            ' Pays two percent of the integrated daily wage for each day worked. Example:
            ' SueldoIntegrado 400, 15 period days and 2 absences give 400 × 13 × 0.02 = 104.
            lImporteSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - iDAUS) * 0.02
            lcCONCEPTOS("SAR").Total = lImporteSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Both accumulators are reset first, so calling the method again recomputes the sums
            ' instead of adding onto the last run.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each lcCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Only perceptions flagged Totaliza count toward PERC.
                If lcCONCEPTO.TipoConcepto.Trim = "P" And lcCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total = mCONCEPTOS("PERC").Total + lcCONCEPTO.Total
                End If
                ' NOGR collects AJUSTE-class perceptions whether or not they are flagged Totaliza,
                ' so one concept can count in both PERC and NOGR.
                If lcCONCEPTO.TipoConcepto.Trim = "P" And lcCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total = mCONCEPTOS("NOGR").Total + lcCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Reset first so repeated calls do not accumulate; only deductions flagged Totaliza
            ' are added.
            mCONCEPTOS("DEDU").Total = 0
            For Each lcCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If lcCONCEPTO.TipoConcepto.Trim = "D" And lcCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += lcCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lNetoaPagar As Double

            ' Net pay is PERC minus DEDU, so both sums must be computed before this runs.
            lNetoaPagar = lcCONCEPTOS("PERC").Total - lcCONCEPTOS("DEDU").Total

            ' All three payment concepts are cleared first, so only the one matching the payment
            ' type carries the net amount; an unrecognized TipoPago leaves all three at 0.
            lcCONCEPTOS("CHEQ").Total = 0
            lcCONCEPTOS("TOTA").Total = 0
            lcCONCEPTOS("TARJ").Total = 0

            ' The payment type is matched after trimming and upper-casing, so the comparison
            ' ignores case and surrounding spaces.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                lcCONCEPTOS("TARJ").Total = lNetoaPagar
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lcCONCEPTOS("CHEQ").Total = lNetoaPagar
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                lcCONCEPTOS("TOTA").Total = lNetoaPagar
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lNetoaPagar As Double
            Dim iRegistros As Integer
            Dim lcTRABAJDOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lcPERIODO As CLS_PERIODO = mPERIODO
            Dim lSobreGiro As Double


            lNetoaPagar = lcCONCEPTOS("PERC").Total - lcCONCEPTOS("DEDU").Total

            ' The overdraft step runs only when there is a deduction total; with DEDU at 0, SGIRO
            ' keeps whatever value it already had.
            If lcCONCEPTOS("DEDU").Total <> 0 Then
                ' The overdraft record is passed the net amount whether it is positive or
                ' negative; the count it returns goes into iRegistros.
                iRegistros = CLS_CONCEPTO.CreaSobreGiro(lcTRABAJDOR.Clave.Trim, lcPERIODO.SecuenciaActual, lNetoaPagar, lcPERIODO.Clave.Trim)
                ' Example: PERC 1000 and DEDU 1200 give a net of -200, so SGIRO becomes 200, while
                ' the payment concept below still receives -200.
                If lNetoaPagar < 0 Then
                    lSobreGiro = lNetoaPagar * -1
                    lcCONCEPTOS("SGIRO").Total = lSobreGiro
                Else
                    lcCONCEPTOS("SGIRO").Total = 0
                End If
            End If

            ' Same clearing and routing by payment type as c_CHEQ_NOMINA_ELECTRONICA_, now after
            ' the overdraft step.
            lcCONCEPTOS("CHEQ").Total = 0
            lcCONCEPTOS("TOTA").Total = 0
            lcCONCEPTOS("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                lcCONCEPTOS("TARJ").Total = lNetoaPagar
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lcCONCEPTOS("CHEQ").Total = lNetoaPagar
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                lcCONCEPTOS("TOTA").Total = lNetoaPagar
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Applies only to card or cheque payment; for other types CHEQ1 is left as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                With lcCONCEPTOS
                    ' CHEQ1 subtracts only concepts 51, 59, 65 and REDO from PERC, not the full
                    ' DEDU total. Example: PERC 5000 with those four totalling 800 gives 4200.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Sets TOTA only for cash payment; other payment types leave TOTA untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                With lcCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' A local sum that is assigned at the end, so EXEN needs no reset before the loop.
            Dim lExento As Double = 0
            For Each lsCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Counts the exempt part of every perception with a nonzero total, plus concept 49
                ' whatever its type or total.
                If (lsCONCEPTO.TipoConcepto.Trim = "P" And lsCONCEPTO.Total <> 0) Or lsCONCEPTO.Clave.Trim = "49" Then
                    lExento = lExento + lsCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = lExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPromedio As Double
            Dim lMontoGravado As Double
            Dim lMontoDeducible As Double

            ' When FactorSubcidio is 0, EXDED and EXNDE are not written at all and keep their
            ' earlier values.
            If gPARAMS02.FactorSubcidio <> 0 Then

                ' FactorSubcidio is a percentage. Example: EXEN 1000 with factor 47 gives EXDED
                ' 470 and EXNDE 530; together they always add back to EXEN.
                lPromedio = gPARAMS02.FactorSubcidio / 100
                lMontoDeducible = lcCONCEPTOS("EXEN").Total * lPromedio
                lMontoGravado = lcCONCEPTOS("EXEN").Total - lMontoDeducible
                lcCONCEPTOS("EXDED").Total = lMontoDeducible
                lcCONCEPTOS("EXNDE").Total = lMontoGravado

            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTOTAL1 As Double = 0
            Dim lTOTAL2 As Double = 0
            Dim lTOTAL3 As Double = 0
            Dim lcCONCEPTO As CLS_CONCEPTO
            Dim lSigno As Integer

            ' Sorts taxable amounts by Reglamento code: 80 goes to PGR1, 86 to PGR2 and 79 to
            ' PGR3, and any other code is ignored.
            For Each lcCONCEPTO In lcCONCEPTOS
                Select Case lcCONCEPTO.Reglamento
                    Case 80
                        lTOTAL1 += lcCONCEPTO.Gravado
                    Case 86
                        lTOTAL2 += lcCONCEPTO.Gravado
                    Case 79
                        lTOTAL3 += lcCONCEPTO.Gravado
                End Select
            Next


            ' The three totals are assigned rather than added, so each run replaces the previous
            ' values.
            lcCONCEPTOS("PGR1").Total = lTOTAL1
            lcCONCEPTOS("PGR2").Total = lTOTAL2
            lcCONCEPTOS("PGR3").Total = lTOTAL3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mConceptos2pSn As String
            ' Reset so repeated calls do not accumulate.
            mCONCEPTOS("2%SN").Total = 0
            For Each lcCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The comma is appended and the list is wrapped in commas, so the key matches only
                ' a whole entry of Conceptos2pSn, the last one included.
                mConceptos2pSn = lcCONCEPTO.Clave.Trim & ","
                ' Spaces are stripped from the parameter list before matching. Example: "01, 05"
                ' becomes ",01,05,", which matches key 05 but not key 0.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mConceptos2pSn) And _
                    lcCONCEPTO.TipoConcepto.Trim = "P" And _
                    lcCONCEPTO.Total <> 0 And _
                    lcCONCEPTO.Totaliza = True Then
                    ' The rate is multiplied exactly as stored, unlike FactorSubcidio, which is
                    ' divided by 100. A rate of 0.02 on a total of 5000 adds 100.
                    mCONCEPTOS("2%SN").Total += lcCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Copies the worker's incapacity, vacation and absence day counts into concepts;
            ' c_SAR_PROVISION_SAR_ reads DAUS from here.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Clears CHEQ for card or cheque payment, and clears TOTA for every other payment
            ' type.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lcPERIODO As CLS_PERIODO = mPERIODO
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iDaysInMonth As Integer
            Dim lTOTA As Double
            Dim mTOTA As Double

            iDaysInMonth = System.DateTime.DaysInMonth(Year(lcPERIODO.FechaInicial), Month(lcPERIODO.FechaInicial))
            lTOTA = lcCONCEPTOS("50").Total
            ' The method does nothing unless at least one 01A capture is nonzero.
            If lcCONCEPTOS("01A").Cap1 <> 0 Or lcCONCEPTOS("01A").Cap2 <> 0 Or lcCONCEPTOS("01A").Cap3 <> 0 Then
                ' Cap1 is an amount in foreign currency, converted with TipoCambio; Cap3 is used
                ' as it stands. If only Cap2 is set, 01A's Total is not changed and mTOTA stays 0.
                If lcCONCEPTOS("01A").Cap1 <> 0 Then
                    lcCONCEPTOS("01A").Total = lcCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    ' Half of 01A is the basis for concept 61 below. Example: Cap1 100 at
                    ' TipoCambio 20 gives 01A 2000 and mTOTA 1000.
                    mTOTA = lcCONCEPTOS("01A").Total / 2
                ElseIf lcCONCEPTOS("01A").Cap3 <> 0 Then
                    lcCONCEPTOS("01A").Total = lcCONCEPTOS("01A").Cap3
                    mTOTA = lcCONCEPTOS("01A").Total / 2
                End If

                ' The first nonzero capture of concept 61 takes precedence over the computed
                ' value.
                If lcCONCEPTOS("61").Cap1 <> 0 Then
                    lcCONCEPTOS("61").Total = lcCONCEPTOS("61").Cap1
                ElseIf lcCONCEPTOS("61").Cap2 <> 0 Then
                    lcCONCEPTOS("61").Total = lcCONCEPTOS("61").Cap2
                ElseIf lcCONCEPTOS("61").Cap3 <> 0 Then
                    lcCONCEPTOS("61").Total = lcCONCEPTOS("61").Cap3
                Else
                    ' Continuing the example, with 65A at 150, concept 61 becomes 1000 − 150 =
                    ' 850.
                    lcCONCEPTOS("61").Total = mTOTA - lcCONCEPTOS("65A").Total
                    ' The computed value is stored as Cap1 and saved as an incidence, so later
                    ' runs take the Cap1 branch above and keep 850 fixed.
                    lcCONCEPTOS("61").Cap1 = lcCONCEPTOS("61").Total
                    lcCONCEPTOS("61").Capturado = True
                    lcCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If
                If lcCONCEPTOS("50").Cap1 <> 0 Then
                    ' CHEQ is read as it stands at this call, so it must already be computed for
                    ' the result to be net of it.
                    lcCONCEPTOS("50").Total = lcCONCEPTOS("50").Cap1 - lcCONCEPTOS("CHEQ").Total
                    lcCONCEPTOS("50").Capturado = True
                    ' Cap1 keeps the amount before CHEQ and is saved back as an incidence; each
                    ' run subtracts the current CHEQ from it into Total.
                    lcCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf lcCONCEPTOS("50").Cap2 <> 0 Then
                    lcCONCEPTOS("50").Total = lcCONCEPTOS("50").Cap2
                ElseIf lcCONCEPTOS("50").Cap3 <> 0 Then
                    lcCONCEPTOS("50").Total = lcCONCEPTOS("50").Cap3
                Else
                    ' With no capture, concept 50 is seeded from concept 61. Example: 61 at 850
                    ' and CHEQ at 300 give 50 a Total of 550, with Cap1 kept at 850.
                    lcCONCEPTOS("50").Cap1 = lcCONCEPTOS("61").Total
                    lcCONCEPTOS("50").Total = lcCONCEPTOS("50").Cap1 - lcCONCEPTOS("CHEQ").Total
                    lcCONCEPTOS("50").Capturado = True
                    lcCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            For Each lsCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The key is matched as a plain substring of ConceptosIETU, with no comma
                ' delimiting and case-sensitive.
                If InStr(gPARAMS02.ConceptosIETU, lsCONCEPTO.Clave.Trim) <> 0 Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

End Class
