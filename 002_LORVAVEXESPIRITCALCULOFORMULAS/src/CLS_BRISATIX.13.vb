' Payroll formula routines for one worker and one period, each reading and writing the Total of
' concepts that a shared concepts collection finds by key. The provision methods look up vacation
' days and a premium percentage in the integration-types table by worker type and seniority. The
' summing methods total perception and deduction concepts, and the payment methods split the net
' between the card, check and cash concepts. Order matters: the net and payment methods read PERC
' and DEDU, the deductible split reads EXEN, and concept "50" subtracts CHEQ, so the routines that
' fill those must run first. Every method catches its own exception and shows the message, so
' totals written before the failure stay as they are.
Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Vacation provision: yearly vacation days prorated over 365, times the counted days (DNOM +
    ''' DPEND + SEPD), times the daily salary. For example, 12 days with 15 counted days and a
    ''' salary of 300 gives 12/365 × 15 × 300 ≈ 147.95.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Completed years of service plus one: hired in December with the period ending
                ' the next January gives 0 full years, so Antiguedad is 1.
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Single quotes in the worker type are doubled so they cannot end the filter
                ' string early. Seniority is compared as a quoted literal, and only the first
                ' matching row is read.
                Dim rows() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
                Dim TotalFinal As Double
                If rows.Length > 0 Then
                    Dim dias_vacaciones As Integer = rows(0)("dias_vacaciones")
                    TotalFinal = ((dias_vacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total)) * mTRABAJADOR.SueldoDiario
                End If
                ' PVAC is always overwritten, so when no table row matches the worker type and
                ' seniority it becomes 0 rather than keeping an earlier amount.
                .Item("PVAC").Total = TotalFinal
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup and base as the vacation provision, then applies the row's premium
    ''' percentage. For example, a base of 147.95 with porcentaje_prima 25 gives about 36.99.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim rows() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
                Dim TotalFinal As Double
                If rows.Length > 0 Then
                    Dim dias_vacaciones As Integer = rows(0)("dias_vacaciones")
                    Dim porcentaje_prima As Double = rows(0)("porcentaje_prima")
                    TotalFinal = ((dias_vacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario) * (porcentaje_prima / 100)
                End If
                ' As with PVAC, a missing table row leaves TotalFinal at its default, so PROPV is
                ' reset to 0.
                .Item("PROPV").Total = TotalFinal
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision is 2% of the integrated salary times the days worked minus absence days. For
    ''' example, an integrated salary of 400 with 15 days and 1 absence gives 400 × 14 × 0.02 = 112.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The absence total is converted to Integer, so a fractional day count is rounded
                ' before the subtraction.
                Dim DiasAusentismo As Integer = .Item("DAUS").Total
                Dim DiasLabor As Double = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                Dim TotalFinal As Double = mTRABAJADOR.SueldoIntegrado * (DiasLabor - DiasAusentismo) * 0.02
                .Item("SAR").Total = TotalFinal
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    'SUMA TODOS LOS CONCEPTOS DE PERCEPCION
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rConcepto As CLS_CONCEPTO
            ' Both accumulators are zeroed first so that running the routine again does not add
            ' onto the previous sum. NOGR collects perceptions of class AJUSTE whether or not they
            ' totalize, so a concept can count in both PERC and NOGR.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each rConcepto In mCONCEPTOS
                If rConcepto.TipoConcepto.Trim = "P" And rConcepto.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += rConcepto.Total
                End If
                If rConcepto.TipoConcepto.Trim = "P" And rConcepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += rConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rConcepto As CLS_CONCEPTO
            ' Zeroed before summing for the same reason as PERC. Only deductions (type "D")
            ' flagged Totaliza add into DEDU.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each rConcepto In mCONCEPTOS
                If rConcepto.TipoConcepto.Trim = "D" And rConcepto.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += rConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The net is PERC minus DEDU and may be negative. All three payment concepts are zeroed, then
    ''' only the one matching the trimmed, upper-cased payment type receives the net. Any other
    ''' payment type leaves all three at zero.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Neto As Double
            With mCONCEPTOS
                Neto = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as the method above, with an overdraft step. When DEDU is nonzero, CreaSobreGiro
    ''' is called with the worker key, current sequence, net and period key. SGIRO then holds the
    ''' shortfall as a positive amount, so a net of -50 gives SGIRO 50. When DEDU is 0, SGIRO is
    ''' left untouched.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Neto As Double
            With mCONCEPTOS
                Neto = .Item("PERC").Total - .Item("DEDU").Total
                If .Item("DEDU").Total <> 0 Then
                    Dim ok As Integer
                    ok = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Neto, mPERIODO.Clave.Trim)
                    If Neto < 0 Then
                        Dim sobreg As Double = Neto * -1
                        .Item("SGIRO").Total = sobreg
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The payment concept still receives the raw net, negative or not; the overdraft
                ' is only mirrored in SGIRO.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' CHEQ1 is PERC minus concepts 51, 59, 65 and REDO, not minus DEDU. It is only written
            ' for card or check payment; cash workers keep whatever CHEQ1 held.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only cash workers get TOTA set to PERC minus DEDU; for other payment types TOTA is
            ' not touched here.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rConcepto As CLS_CONCEPTO
            Dim Exen As Double

            Exen = 0
            For Each rConcepto In mCONCEPTOS
                ' Adds the exempt part of every perception with a nonzero Total, whether or not
                ' the concept totalizes. The sum is built locally and assigned once, so EXEN is
                ' replaced rather than accumulated.
                If rConcepto.TipoConcepto.Trim = "P" And Not rConcepto.Total = 0 Then
                    Exen += rConcepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = Exen

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' FactorSubcidio is a percentage of EXEN that is deductible; the rest is
                ' non-deductible. For example, a factor of 30 on an EXEN of 1000 gives EXDED 300
                ' and EXNDE 700. A factor of 0 skips the block, so EXDED and EXNDE keep their
                ' previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Dedu As Double = gPARAMS02.FactorSubcidio / 100
                    Dim EXDED, EXNDE As Double
                    EXDED = .Item("EXEN").Total * Dedu
                    EXNDE = .Item("EXEN").Total - EXDED
                    .Item("EXDED").Total = EXDED
                    .Item("EXNDE").Total = EXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The whole calculation is delegated; this wrapper only adds its own label to the
            ' error message.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rConcepto As CLS_CONCEPTO
            Dim Cadena As String
            ' All three bases are zeroed before the loop, since each concept adds into them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each rConcepto In mCONCEPTOS
                ' The key is searched with a trailing comma, so the parameter list must write each
                ' key followed by a comma. A nonzero position from InStr counts as found.
                Cadena = rConcepto.Clave.Trim & ","
                If InStr(gPARAMS02.Conceptos2pSn, Cadena) And rConcepto.TipoConcepto.Trim = "P" And Not rConcepto.Total = 0 And rConcepto.Totaliza Then
                    ' For example, with a rate of 0.02, a 1000 perception adds 20 to 2%SN and 1000
                    ' to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += rConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += rConcepto.Total
                End If
                ' The IETU base only checks that the key appears in the list. It uses no comma,
                ' type, Totaliza or zero-total filter.
                If InStr(gPARAMS02.ConceptosIETU, rConcepto.Clave.Trim) Then
                    mCONCEPTOS.Item("BIETU").Total += rConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies the worker's incapacity, vacation and absence day counts into concepts.
                ' DAUS later feeds the SAR calculation.
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Zeroes CHEQ for card or check payers and TOTA for everyone else; TARJ is left as
                ' it is.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    mCONCEPTOS.Item("CHEQ").Total = 0
                Else
                    mCONCEPTOS.Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'aplicar el calculo
            If True Then
                Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim rPERIODO As CLS_PERIODO = mPERIODO
                Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                '-------------------------------------------------------------------
                '@FORMULAS PROPIAS DE LA COMPROBACION
                '-------------------------------------------------------------------
                Dim iDiasMes As Integer = Date.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
                Dim mTotalPercepciones As Double = rCONCEPTOS.Item("50").Total

                ' Nothing changes unless concept 01A has at least one nonzero capture.
                If rCONCEPTOS.Item("01A").Cap1 <> 0 Or rCONCEPTOS.Item("01A").Cap2 <> 0 Or rCONCEPTOS.Item("01A").Cap3 <> 0 Then


                    Dim Total01A As Double

                    ' Cap1 is treated as a foreign amount and converted with TipoCambio; Cap3 is
                    ' already local. Half of the result goes to Total01A. For example, Cap1 100 at
                    ' a rate of 20 gives a Total of 2000 and a Total01A of 1000. If only Cap2 is
                    ' set, 01A's Total is kept and Total01A stays 0.
                    If rCONCEPTOS.Item("01A").Cap1 <> 0 Then
                        rCONCEPTOS.Item("01A").Total = rCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                        Total01A = rCONCEPTOS.Item("01A").Total / 2
                    ElseIf rCONCEPTOS.Item("01A").Cap3 <> 0 Then
                        rCONCEPTOS.Item("01A").Total = rCONCEPTOS.Item("01A").Cap3
                        Total01A = rCONCEPTOS.Item("01A").Total / 2
                    End If

                    ' Concept 61 takes its first nonzero capture. Otherwise it is half of 01A
                    ' minus 65A, such as 1000 - 150 = 850, and that amount is saved as Cap1,
                    ' marked captured and recorded as an incidence for the worker. Later runs then
                    ' take the Cap1 branch.
                    If rCONCEPTOS.Item("61").Cap1 <> 0 Then
                        rCONCEPTOS.Item("61").Total = rCONCEPTOS.Item("61").Cap1
                    ElseIf rCONCEPTOS.Item("61").Cap2 <> 0 Then
                        rCONCEPTOS.Item("61").Total = rCONCEPTOS.Item("61").Cap2
                    ElseIf rCONCEPTOS.Item("61").Cap3 <> 0 Then
                        rCONCEPTOS.Item("61").Total = rCONCEPTOS.Item("61").Cap3
                    Else
                        rCONCEPTOS.Item("61").Total = Total01A - rCONCEPTOS.Item("65A").Total
                        rCONCEPTOS.Item("61").Cap1 = rCONCEPTOS.Item("61").Total
                        rCONCEPTOS.Item("61").Capturado = True
                        rCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' The first nonzero capture wins. Only the Cap1 path and the fallback subtract
                    ' CHEQ and record an incidence; Cap2 and Cap3 are used as they are. For
                    ' example, Cap1 850 with CHEQ 300 gives a Total of 550.
                    If rCONCEPTOS.Item("50").Cap1 <> 0 Then
                        ' Cap1 persists between runs and keeps the amount before CHEQ; each run
                        ' subtracts CHEQ from it into Total.
                        rCONCEPTOS.Item("50").Total = rCONCEPTOS.Item("50").Cap1 - rCONCEPTOS.Item("CHEQ").Total
                        rCONCEPTOS.Item("50").Capturado = True
                        rCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf rCONCEPTOS.Item("50").Cap2 <> 0 Then
                        rCONCEPTOS.Item("50").Total = rCONCEPTOS.Item("50").Cap2
                    ElseIf rCONCEPTOS.Item("50").Cap3 <> 0 Then
                        rCONCEPTOS.Item("50").Total = rCONCEPTOS.Item("50").Cap3
                    Else
                        ' 61 is saved as the capture, so the next run takes the Cap1 branch and
                        ' gets the same amount.
                        rCONCEPTOS.Item("50").Cap1 = rCONCEPTOS.Item("61").Total
                        rCONCEPTOS.Item("50").Total = rCONCEPTOS.Item("50").Cap1 - rCONCEPTOS.Item("CHEQ").Total
                        rCONCEPTOS.Item("50").Capturado = True
                        rCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rConcepto As CLS_CONCEPTO

            For Each rConcepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, rConcepto.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


#Region "NOMINA FUNCIONES"

    ''' <summary>
    ''' Fills perceptions whose Total is still 0: a captured concept takes its first nonzero capture
    ''' among Cap1, Cap2 and Cap3. Perceptions that already have a Total are skipped completely.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO
            For Each rCONCEPTO In mCONCEPTOS
                If rCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And rCONCEPTO.Total = 0 Then
                    If rCONCEPTO.Capturado Then
                        If Not rCONCEPTO.Cap1 = 0 Then
                            rCONCEPTO.Total = rCONCEPTO.Cap1
                        ElseIf Not rCONCEPTO.Cap2 = 0 Then
                            rCONCEPTO.Total = rCONCEPTO.Cap2
                        ElseIf Not rCONCEPTO.Cap3 = 0 Then
                            rCONCEPTO.Total = rCONCEPTO.Cap3
                        Else
                            rCONCEPTO.Total = 0
                        End If
                    End If

                    rCONCEPTO.Exento = 0
                    ' Exento is reset, and the whole Total counts as taxable only when ClaseCon is
                    ' exactly "NORMAL". This compare is untrimmed, unlike the type check above, so
                    ' padded values fall to 0.
                    rCONCEPTO.Gravado = IIf(rCONCEPTO.ClaseCon = "NORMAL", rCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 for regulation 80, 86 or
    ''' 79; any other regulation adds nothing. The targets hold a correct sum only if they are
    ''' zeroed before the first call.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento

                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Handles every deduction regardless of its current Total. A captured deduction takes its
    ''' first nonzero capture, or 0. An uncaptured one is recalculated from the balances through
    ''' fnCALCULaSALDoCONCEPTo, but only when AplicaSaldos is set and the concept keeps a balance.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim rCONCEPTO As CLS_CONCEPTO
            'aplicar los saldos y deducciones
            For Each rCONCEPTO In mCONCEPTOS
                If rCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If rCONCEPTO.Capturado Then
                        If Not rCONCEPTO.Cap1 = 0 Then
                            rCONCEPTO.Total = rCONCEPTO.Cap1
                        ElseIf Not rCONCEPTO.Cap2 = 0 Then
                            rCONCEPTO.Total = rCONCEPTO.Cap2
                        ElseIf Not rCONCEPTO.Cap3 = 0 Then
                            rCONCEPTO.Total = rCONCEPTO.Cap3
                        Else
                            rCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If rCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(rCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable parts, so both are cleared on every
                    ' pass.
                    rCONCEPTO.Exento = 0
                    rCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
