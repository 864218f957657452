' Formula routines for one worker's pay in one period, each reading and writing the Total of
' entries in a concept collection keyed by code. Per-concept amounts are rolled up into PERC and
' DEDU, and their difference becomes the net, which is placed in TARJ, CHEQ or TOTA according to
' the worker's TipoPago. Other routines split amounts into exempt and taxable buckets (EXEN,
' EXDED/EXNDE, PGR1–3) and payroll-tax bases, using the shared gPARAMS02 settings for rates,
' factors and code lists. Several routines read totals that others write, so the roll-ups must be
' filled before the routines that read them run. Any exception is shown in a message box and the
' rest of that routine is skipped, so the caller continues with whatever totals were already
' written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CONSOFT.GANESHA.ARCHIVOS
Imports CONSOFT
Partial Public Class CLS_CRYSTAL_VTA
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
    ''' <summary>
    ''' Writes SAR as integrated salary × paid days × 0.02, where paid days are the period's days,
    ''' plus one in some 31-day months, minus the absence days held in DAUS. DAUS must be filled
    ''' before this runs.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            ' Month length comes from the period's start date only, so a period that crosses into
            ' another month is judged by its first month.
            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            Dim DiasMes31 As Integer = 0
            ' The extra day applies only when all five tests pass: the month has 31 days,
            ' Categoria starts with Q, the period ends the month, TipoTrabajador starts with C,
            ' and PagoConfianza is on. VB's And evaluates every operand, so each property is read
            ' even when an earlier test fails.
            If DiasDelMes = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasMes31 = 1
            End If
            Dim iDAUS As Integer = vCONCEPTOS("DAUS").Total
            ' Example: SueldoIntegrado 500, Dias 15, extra day 1, DAUS 2 gives 500 × (15 + 1 − 2)
            ' × 0.02 = 140.
            Dim Resultado As Double = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + DiasMes31 - iDAUS) * 0.02
            vCONCEPTOS("SAR").Total = Resultado
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for active workers of type SAB in company 003, branch 043.
    ''' Otherwise AYDE keeps whatever total it already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If vTRABAJADOR.Activo Then
                If vTRABAJADOR.TipoTrabajador.Trim() = "SAB" Then
                    If vTRABAJADOR.ClaveCompania.Trim() = "003" And vTRABAJADOR.ClaveSucursal.Trim() = "043" Then
                        vCONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds PERC and NOGR from zero on each run, so calling it twice does not double the sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            ' PERC and NOGR are themselves entries in the collection being walked, so their
            ' running totals are visible during the loop. A P-type entry with Totaliza set would
            ' be added into itself.
            For Each vCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += vCONCEPTO.Total
                End If
                ' The AJUSTE test does not check Totaliza, so an adjustment can count toward NOGR
                ' even when it is left out of PERC.
                If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += vCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of every D-type concept marked Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each vCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If vCONCEPTO.TipoConcepto.Trim = "D" And vCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += vCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must already be totalled. All three payment concepts are
    ''' cleared first, so only the one matching TipoPago (compared case-insensitively after
    ''' trimming) holds the net. Any other TipoPago leaves all three at zero. Example: PERC 8000,
    ''' DEDU 1500 and "tarjeta" give TARJ 6500.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTotaPago As Double = vCONCEPTOS("PERC").Total - vCONCEPTOS("DEDU").Total
            vCONCEPTOS("CHEQ").Total = 0
            vCONCEPTOS("TOTA").Total = 0
            vCONCEPTOS("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                vCONCEPTOS("TARJ").Total = vTotaPago
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                vCONCEPTOS("CHEQ").Total = vTotaPago
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                vCONCEPTOS("TOTA").Total = vTotaPago
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same payment split as the routine above, but it first records an overdraft whenever any
    ''' deduction exists.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vTotaPago As Double = vCONCEPTOS("PERC").Total - vCONCEPTOS("DEDU").Total
            ' With DEDU at zero, neither CreaSobreGiro nor SGIRO is touched, so SGIRO keeps its
            ' earlier value. Otherwise the signed net is passed on, and SGIRO holds the shortfall
            ' as a positive amount, or zero when the net is not negative.
            If vCONCEPTOS("DEDU").Total <> 0 Then
                Dim iRes As Integer = CLS_CONCEPTO.CreaSobreGiro(vTRABAJADOR.Clave.Trim, vPERIODO.SecuenciaActual, vTotaPago, vPERIODO.Clave.Trim)
                ' Example: PERC 1000 and DEDU 1200 give a net of −200, so SGIRO becomes 200. The
                ' payment concept still receives −200 below.
                If vTotaPago < 0 Then
                    Dim Resultado As Double = vTotaPago * -1
                    vCONCEPTOS("SGIRO").Total = Resultado
                Else
                    vCONCEPTOS("SGIRO").Total = 0
                End If
            End If
            vCONCEPTOS("CHEQ").Total = 0
            vCONCEPTOS("TOTA").Total = 0
            vCONCEPTOS("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                vCONCEPTOS("TARJ").Total = vTotaPago
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                vCONCEPTOS("CHEQ").Total = vTotaPago
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                vCONCEPTOS("TOTA").Total = vTotaPago
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque payers only, sets CHEQ1 to PERC less the sum of concepts 51, 59, 65 and
    ''' REDO, rather than less DEDU. For cash payers, CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                vCONCEPTOS("CHEQ1").Total = vCONCEPTOS("PERC").Total - (vCONCEPTOS("51").Total + vCONCEPTOS("59").Total + vCONCEPTOS("65").Total + vCONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the net (PERC − DEDU) into TOTA only for cash payers. TOTA is not cleared for other
    ''' payment types.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                vCONCEPTOS("TOTA").Total = vCONCEPTOS("PERC").Total - vCONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try
    End Function
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim vEXEN As Double = 0
            For Each vCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' VB's And binds tighter than Or, so an entry counts when it is a nonzero P-type
                ' concept, or when its key is 49 whatever its type or total. The sum is of Exento
                ' amounts, not totals.
                If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Total <> 0 Or vCONCEPTO.Clave.Trim = "49" Then vEXEN += vCONCEPTO.Exento
            Next
            mCONCEPTOS("EXEN").Total = vEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, read as a percentage, so EXEN must be computed first.
    ''' Example: EXEN 1000 with factor 30 gives EXDED 300 and EXNDE 700. With a factor of zero, both
    ''' outputs keep their previous values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim Res01 As Double = gPARAMS02.FactorSubcidio / 100
                Dim SDED As Double = vCONCEPTOS("EXEN").Total * Res01
                Dim NDED As Double = vCONCEPTOS("EXEN").Total - SDED
                vCONCEPTOS("EXDED").Total = SDED
                vCONCEPTOS("EXNDE").Total = NDED
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Groups each concept's Gravado by its Reglamento value into PGR1, PGR2 and PGR3, overwriting
    ''' their totals. Concepts with any other Reglamento value are left out of all three.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim vPGR1 As Double = 0
            Dim vPGR2 As Double = 0
            Dim vPGR3 As Double = 0
            For Each vCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Select Case vCONCEPTO.Reglamento
                    Case enumReglImpuestos.Primero
                        vPGR1 += vCONCEPTO.Gravado
                    Case enumReglImpuestos.Segundo
                        vPGR2 += vCONCEPTO.Gravado
                    Case enumReglImpuestos.Tercero
                        vPGR3 += vCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = vPGR1
            mCONCEPTOS("PGR2").Total = vPGR2
            mCONCEPTOS("PGR3").Total = vPGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' All three outputs are cleared first. 2%SN accumulates totals times the
    ''' _2PorcientoSobreNomina rate, and B2%N accumulates the untaxed base, so B2%N × rate equals
    ''' 2%SN.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            Dim vPrueba As String
            For Each vCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Spaces are stripped from the parameter list, so "01, 05" is matched as
                ' ",01,05,". A key of 5 then does not match 05.
                vPrueba = vCONCEPTO.Clave.Trim + ","
                ' The list is wrapped in commas and searched for ",key,", so only a whole entry of
                ' Conceptos2pSn matches. A nonzero InStr position counts as a match.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & vPrueba) And vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Total <> 0 And vCONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += vCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += vCONCEPTO.Total
                End If
                'AÑADIR BASE ISR ETU
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & vCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += vCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads the worker's disability and absence days into DINCAP and DAUS, where DAUS is the value
    ''' the SAR formula subtracts. It then zeroes the payment concept: CHEQ for card or cheque
    ''' payers (TARJ is not touched) and TOTA for everyone else.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when concept 01A has at least one nonzero capture. It then derives 01A, 61 and 50
    ''' in that order, because each one feeds the next.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            Dim Res As Double
            Dim iDAUS As Double = vCONCEPTOS("50").Total
            ' Cap1 is converted with TipoCambio and Cap3 is taken as is. If only Cap2 is set,
            ' 01A's total is left unchanged and Res stays zero. Example: Cap1 100 at TipoCambio 20
            ' gives 01A 2000 and Res 1000.
            If vCONCEPTOS("01A").Cap1 <> 0 Or vCONCEPTOS("01A").Cap2 <> 0 Or vCONCEPTOS("01A").Cap3 <> 0 Then
                If vCONCEPTOS("01A").Cap1 <> 0 Then
                    vCONCEPTOS("01A").Total = vCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    Res = vCONCEPTOS("01A").Total / 2
                ElseIf vCONCEPTOS("01A").Cap3 <> 0 Then
                    vCONCEPTOS("01A").Total = vCONCEPTOS("01A").Cap3
                    Res = vCONCEPTOS("01A").Total / 2
                End If
                ' A captured value for 61 wins, checked in the order Cap1, Cap2, Cap3. Otherwise
                ' 61 is half of 01A less 65A, e.g. 1000 − 200 = 800. That figure is stored back as
                ' Cap1 and marked captured, so later runs take the first branch.
                If vCONCEPTOS("61").Cap1 <> 0 Then
                    vCONCEPTOS("61").Total = vCONCEPTOS("61").Cap1
                ElseIf vCONCEPTOS("61").Cap2 <> 0 Then
                    vCONCEPTOS("61").Total = vCONCEPTOS("61").Cap2
                ElseIf vCONCEPTOS("61").Cap3 <> 0 Then
                    vCONCEPTOS("61").Total = vCONCEPTOS("61").Cap3
                Else
                    vCONCEPTOS("61").Total = Res - vCONCEPTOS("65A").Total
                    vCONCEPTOS("61").Cap1 = vCONCEPTOS("61").Total
                    vCONCEPTOS("61").Capturado = True
                    ' InsertIncidencia is given the worker's key so the derived value is recorded
                    ' against this worker, just as a manual capture would be.
                    vCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' CHEQ is read as it stands at this point, so its value depends on whether the
                ' payment routines ran before this one.
                If vCONCEPTOS("50").Cap1 <> 0 Then
                    ' Cap1 holds the amount before CHEQ is taken off and is kept as a capture, so
                    ' a rerun gives the same total.
                    vCONCEPTOS("50").Total = vCONCEPTOS("50").Cap1 - vCONCEPTOS("CHEQ").Total
                    vCONCEPTOS("50").Capturado = True
                    vCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf vCONCEPTOS("50").Cap2 <> 0 Then
                    vCONCEPTOS("50").Total = vCONCEPTOS("50").Cap2
                ElseIf vCONCEPTOS("50").Cap3 <> 0 Then
                    vCONCEPTOS("50").Total = vCONCEPTOS("50").Cap3
                Else
                    ' Example: 61 at 2500 and CHEQ at 1000 give 50 = 1500, with Cap1 at 2500 saved
                    ' as a capture like 61.
                    vCONCEPTOS("50").Cap1 = vCONCEPTOS("61").Total
                    vCONCEPTOS("50").Total = vCONCEPTOS("50").Cap1 - vCONCEPTOS("CHEQ").Total
                    vCONCEPTOS("50").Capturado = True
                    vCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            For Each vCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, vCONCEPTO.Clave.Trim) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills only P-type concepts whose Total is still zero. Those with a nonzero Total keep their
    ''' existing Exento and Gravado values.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            For Each vCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If vCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And vCONCEPTO.Total = 0 Then
                    ' A captured concept takes its first nonzero capture in the order Cap1, Cap2,
                    ' Cap3. An uncaptured concept stays at zero.
                    If vCONCEPTO.Capturado Then
                        If vCONCEPTO.Cap1 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap1
                        ElseIf vCONCEPTO.Cap2 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap2
                        ElseIf vCONCEPTO.Cap3 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap3
                        Else
                            vCONCEPTO.Total = 0
                        End If
                    End If
                    vCONCEPTO.Exento = 0
                    ' The whole amount counts as taxable only when ClaseCon is exactly "NORMAL",
                    ' without trimming. Any other class is treated as neither exempt nor taxable.
                    vCONCEPTO.Gravado = IIf(vCONCEPTO.ClaseCon = "NORMAL", vCONCEPTO.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the taxable part (Total − Exento) of one concept to the PGR bucket chosen by its
    ''' Reglamento. It adds to whatever the buckets already hold and never clears them, unlike the
    ''' PGR1 formula, which overwrites them.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case enumReglImpuestos.Primero
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case enumReglImpuestos.Segundo
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case enumReglImpuestos.Tercero
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the perceptions pass, this handles every D-type concept, whether or not its Total is
    ''' already set. Every deduction ends with Exento and Gravado at zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each vCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If vCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    'CAPTURAS
                    If vCONCEPTO.Capturado Then
                        If vCONCEPTO.Cap1 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap1
                        ElseIf vCONCEPTO.Cap2 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap2
                        ElseIf vCONCEPTO.Cap3 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap3
                        Else
                            vCONCEPTO.Total = 0
                        End If
                    Else
                        ' Balance handling runs only for uncaptured concepts, when the caller
                        ' passes AplicaSaldos and the concept has IsManejaSaldo set. Other
                        ' uncaptured deductions keep their current Total.
                        If AplicaSaldos Then
                            If vCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(vCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    vCONCEPTO.Exento = 0
                    vCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub
End Class
