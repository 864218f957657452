' Computes payroll provisions, totals and net pay for one worker and one period, writing each
' result into a named concept of the shared concept collection. Several methods read totals that
' other methods here produce: the net-pay methods read PERC and DEDU, and c_EXEN_DEDUCIBLE_ reads
' EXEN, so those must run first. Provision amounts come from the worker's salaries, the period's
' day counts, the global gPARAMS02 settings, and rows of MOD_TABLAS.dbTIPOSINTEGRACION matched by
' worker type and seniority. Each method catches its own exceptions, shows the message in a
' MessageBox and returns without a value, so a failure leaves the target concept unchanged.
Partial Public Class CLS_TORRELIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Provision is 5% of the integrated salary over the paid days, which are the period days plus
    ''' an optional extra day minus the absence days in DAUS. For example, with SueldoIntegrado 400,
    ''' Dias 15, one extra day and DAUS 2, the result is 400 * 14 * 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR : lCONCEPTOS = mCONCEPTOS : End With
            With mPERIODO
                ' Uses the month of the period's start date, so a period starting in March gives
                ' 31 even if it ends in April.
                Dim lDiasDelMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim lDiasAdicionales As Integer = 0
                ' The extra day applies only when all five conditions hold: a 31-day month, a
                ' category starting with "Q", a month-end period, a worker type starting with "C",
                ' and the global PagoConfianza flag. Because `And` does not short-circuit, every
                ' operand is evaluated, and a Nothing TipoTrabajador throws here and is caught
                ' below.
                If lDiasDelMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    lDiasAdicionales = 1
                End If
                ' Assigning the Double total to an Integer rounds to the nearest even integer, so
                ' 2.5 absence days count as 2.
                Dim lDias_Faltas As Integer = lCONCEPTOS.Item("DAUS").Total
                lCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + lDiasAdicionales - lDias_Faltas) * 0.05
            End With
        Catch ex As Exception
            ' On error PINFP keeps whatever total it had before this call.
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Aguinaldo provision: the table's aguinaldo days are prorated over 365 and applied to the
    ''' days in DNOM plus DPEND at the daily salary. For example, 15 aguinaldo days, DNOM 14, DPEND
    ''' 1 and SueldoDiario 300 give 15 / 365 * 15 * 300 = 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lAntiguedad As Integer
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mCONCEPTOS : lCONCEPTOS = mCONCEPTOS : End With
            ' Seniority counts completed years, and the +1 makes the first year 1. A December
            ' hire with a period ending the next January still gets 1.
            lAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim lDiasAguinaldo As Integer
            Dim lTotal As Double
            ' Matches the table row on worker type and seniority, with seniority compared as a
            ' quoted string. If no row matches, lTotal stays 0.
            Dim lRows As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(lAntiguedad) & "'")
            If lRows.Length > 0 Then
                lDiasAguinaldo = lRows(0)("dias_aguinaldo")
                lTotal = lDiasAguinaldo / 365 * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' Written outside the If, so a worker with no matching table row gets PROAG reset to 0
            ' rather than keeping an earlier value.
            lCONCEPTOS.Item("PROAG").Total = lTotal
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same formula as c_PROAG_PROVISION_AGUINALDO_, except that the extra 31st day (same five
    ''' conditions as the INFONAVIT provision) is added to the day count. With the same figures plus
    ''' the extra day, the result is 15 / 365 * 16 * 300 = 197.26.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lAntiguedad As Integer
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mCONCEPTOS : lCONCEPTOS = mCONCEPTOS : End With

            With mPERIODO
                Dim lDiasDelMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim lDiasAdicionales As Integer = 0
                If lDiasDelMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    lDiasAdicionales = 1
                End If

                lAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim lDiasAguinaldo As Integer
                Dim lTotal As Double
                Dim lRows As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(lAntiguedad) & "'")
                If lRows.Length > 0 Then
                    lDiasAguinaldo = lRows(0)("dias_aguinaldo")
                    ' Only this day count differs from the PROAG formula: lDiasAdicionales is
                    ' added to DNOM + DPEND.
                    lTotal = lDiasAguinaldo / 365 * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total + lDiasAdicionales) * mTRABAJADOR.SueldoDiario
                End If
                ' Set to 0 when no table row matched.
                lCONCEPTOS.Item("AGUI").Total = lTotal
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation provision reads dias_vacaciones instead of dias_aguinaldo but otherwise follows the
    ''' AGUI steps, including the extra day. For example, 12 vacation days, 16 counted days and
    ''' SueldoDiario 300 give 12 / 365 * 16 * 300 = 157.81.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lAntiguedad As Integer
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mCONCEPTOS : lCONCEPTOS = mCONCEPTOS : End With
            With mPERIODO
                Dim lDiasDelMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim lDiasAdicionales As Integer = 0
                If lDiasDelMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    lDiasAdicionales = 1
                End If

                lAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim lDiasVacas As Integer
                Dim lTotal As Double
                Dim lRows As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(lAntiguedad) & "'")
                If lRows.Length > 0 Then
                    lDiasVacas = lRows(0)("dias_vacaciones")
                    lTotal = lDiasVacas / 365 * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total + lDiasAdicionales) * mTRABAJADOR.SueldoDiario
                End If
                lCONCEPTOS.Item("PVAC").Total = lTotal
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium provision uses the vacation-day proration without the extra day, scaled by
    ''' the row's porcentaje_prima. For example, 12 days, DNOM + DPEND of 15, SueldoDiario 300 and
    ''' 25 percent give 12 / 365 * 15 * 300 * 0.25 = 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lAntiguedad As Integer
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mCONCEPTOS : lCONCEPTOS = mCONCEPTOS : End With
            lAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim lDiasVacas As Integer
            Dim lPorcentajeVacas As Double
            Dim lTotal As Double
            Dim lRows As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(lAntiguedad) & "'")
            If lRows.Length > 0 Then
                lDiasVacas = lRows(0)("dias_vacaciones")
                lPorcentajeVacas = lRows(0)("porcentaje_prima")
                lTotal = lDiasVacas / 365 * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (lPorcentajeVacas / 100)
            End If
            ' Reset to 0 when no row matched the worker type and seniority.
            lCONCEPTOS.Item("PROPV").Total = lTotal
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same day count as the INFONAVIT provision, including the extra day and minus DAUS, but at
    ''' 2%. For example, 400 * 14 * 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR : lCONCEPTOS = mCONCEPTOS : End With
            With mPERIODO
                Dim lDiasDelMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim lDiasAdicionales As Integer = 0
                If lDiasDelMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    lDiasAdicionales = 1
                End If
                ' Assigned to an Integer, so a fractional DAUS total is rounded.
                Dim lDiasFaltas As Integer = lCONCEPTOS.Item("DAUS").Total
                Dim lTotal As Double = mTRABAJADOR.SueldoIntegrado * (.Dias + lDiasAdicionales - lDiasFaltas) * 0.02
                lCONCEPTOS.Item("SAR").Total = lTotal
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets a fixed 210 only for an active worker whose type is "SAB", with company "003" and
    ''' branch "043". For anyone else AYDE is not touched, so any earlier value stays.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mCONCEPTOS
                lCONCEPTOS = mCONCEPTOS
                With mTRABAJADOR
                    If .Activo Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                ' Indexed directly on the collection rather than through .Item.
                                lCONCEPTOS("AYDE").Total = 210
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds PERC as the sum of perception ("P") concepts flagged Totaliza, and NOGR as the sum
    ''' of perception concepts of class "AJUSTE" whether or not they are flagged Totaliza. A concept
    ''' can add to both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCon As CLS_CONCEPTO
        Try
            ' Both totals are zeroed first, so calling this again does not double them.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each lCon In mCONCEPTOS
                If lCon.TipoConcepto.Trim = "P" And lCon.Totaliza Then
                    With mCONCEPTOS.Item("PERC")
                        .Total += lCon.Total
                    End With
                End If
                If lCon.TipoConcepto.Trim = "P" And lCon.ClaseCon.Trim = "AJUSTE" Then
                    With mCONCEPTOS.Item("NOGR")
                        .Total += lCon.Total
                    End With
                End If
            Next lCon
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU as the sum of deduction ("D") concepts flagged Totaliza, after zeroing it so
    ''' that repeated calls do not accumulate.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCon As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each lCon In mCONCEPTOS
                If lCon.TipoConcepto.Trim = "D" And lCon.Totaliza Then
                    With mCONCEPTOS.Item("DEDU")
                        .Total += lCon.Total
                    End With
                End If
            Next lCon
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must already be computed. It goes to exactly one of
    ''' TARJ, CHEQ or TOTA, chosen by payment type without regard to case.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lCheque As Double
        Try
            With mCONCEPTOS : lCONCEPTOS = mCONCEPTOS : End With
            lCheque = lCONCEPTOS.Item("PERC").Total - lCONCEPTOS.Item("DEDU").Total
            ' All three payment concepts are cleared first, so an unrecognised payment type leaves
            ' all three at 0 and the net amount is not stored anywhere.
            lCONCEPTOS.Item("CHEQ").Total = 0
            lCONCEPTOS.Item("TOTA").Total = 0
            lCONCEPTOS.Item("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                lCONCEPTOS.Item("TARJ").Total = lCheque
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lCONCEPTOS.Item("CHEQ").Total = lCheque
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                lCONCEPTOS.Item("TOTA").Total = lCheque
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, plus an overdraft step when DEDU is non-zero.
    ''' For example, PERC 1000 and DEDU 1200 give lCheque -200, SGIRO 200, and -200 in the chosen
    ''' payment concept.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lCheque As Double
        Try
            With mTRABAJADOR : lCONCEPTOS = mCONCEPTOS : End With
            With mPERIODO
                lCheque = lCONCEPTOS.Item("PERC").Total - lCONCEPTOS.Item("DEDU").Total
                If lCONCEPTOS.Item("DEDU").Total <> 0 Then
                    ' Runs whenever DEDU is non-zero, whatever the sign of lCheque. It passes the
                    ' worker key, the period's current sequence, the net amount and the period
                    ' key.
                    Dim lSobreGiro As Integer = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, lCheque, .Clave.Trim)
                    If lCheque < 0 Then
                        lCONCEPTOS.Item("SGIRO").Total = lCheque * -1
                    Else
                        ' When DEDU is 0 this branch is skipped entirely and SGIRO keeps its
                        ' previous value.
                        lCONCEPTOS.Item("SGIRO").Total = 0
                    End If
                End If

                lCONCEPTOS.Item("CHEQ").Total = 0
                lCONCEPTOS.Item("TOTA").Total = 0
                lCONCEPTOS.Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    lCONCEPTOS.Item("TARJ").Total = lCheque
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    lCONCEPTOS.Item("CHEQ").Total = lCheque
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    lCONCEPTOS.Item("TOTA").Total = lCheque
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for card or cheque payment: CHEQ1 is PERC minus the sum of concepts "51", "59", "65"
    ''' and "REDO". For other payment types CHEQ1 is left untouched.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS : lCONCEPTOS = mCONCEPTOS : End With
                lCONCEPTOS.Item("CHEQ1").Total = lCONCEPTOS.Item("PERC").Total - (lCONCEPTOS.Item("51").Total + lCONCEPTOS.Item("59").Total + lCONCEPTOS.Item("65").Total + lCONCEPTOS.Item("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU only for cash payment. Unlike the net-pay methods above, it
    ''' does not clear TOTA for other types.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS : lCONCEPTOS = mCONCEPTOS : End With
                lCONCEPTOS.Item("TOTA").Total = lCONCEPTOS.Item("PERC").Total - lCONCEPTOS.Item("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' EXEN sums the Exento amounts of perception concepts with a non-zero total, plus concept "49"
    ''' whatever its type or total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lTotal As Double
        Dim lCon As CLS_CONCEPTO
        Try
            lTotal = 0
            For Each lCon In mCONCEPTOS
                ' Both tests share one If, so concept "49" is counted once even when it is also a
                ' perception with a non-zero total.
                If (lCon.TipoConcepto.Trim = "P" And lCon.Total <> 0) Or (lCon.Clave.Trim = "49") Then
                    lTotal += lCon.Exento
                End If
            Next lCon

            mCONCEPTOS.Item("EXEN").Total = lTotal
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by FactorSubcidio percent: EXDED gets that share and EXNDE the rest. For
    ''' example, EXEN 1000 with a factor of 47 gives 470 and 530. EXEN must be computed first, and a
    ''' factor of 0 leaves both concepts untouched.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            With mCONCEPTOS : lCONCEPTOS = mCONCEPTOS : End With
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim lSubcidio As Double = gPARAMS02.FactorSubcidio / 100
                Dim lTotalDeducible As Double
                lTotalDeducible = lCONCEPTOS.Item("EXEN").Total * lSubcidio
                Dim lTotalNoDeducible As Double
                lTotalNoDeducible = lCONCEPTOS.Item("EXEN").Total - lTotalDeducible
                lCONCEPTOS.Item("EXDED").Total = lTotalDeducible
                lCONCEPTOS.Item("EXNDE").Total = lTotalNoDeducible
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Groups taxed (Gravado) amounts by each concept's Reglamento: 80 into PGR1, 86 into PGR2 and
    ''' 79 into PGR3. Concepts with any other value are ignored.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCon As CLS_CONCEPTO
        Try
            Dim lTotal1 As Double = 0
            Dim lTotal2 As Double = 0
            Dim lTotal3 As Double = 0
            For Each lCon In mCONCEPTOS
                Select Case lCon.Reglamento
                    Case 80
                        lTotal1 += lCon.Gravado
                    Case 86
                        lTotal2 += lCon.Gravado
                    Case 79
                        lTotal3 += lCon.Gravado
                End Select
            Next lCon
            ' Local accumulators are assigned at the end, so these totals are replaced rather than
            ' added to on each call.
            mCONCEPTOS.Item("PGR1").Total = lTotal1
            mCONCEPTOS.Item("PGR2").Total = lTotal2
            mCONCEPTOS.Item("PGR3").Total = lTotal3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the 2% payroll base (B2%N) and the amount (2%SN) from the concepts listed in
    ''' Conceptos2pSn, and the IETU base (BIETU) from those listed in ConceptosIETU. All three are
    ''' reset first.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lStr1 As String
        Dim lCon As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("2%SN").Total = 0              '<-- 2 por ciento sobre nomina
            mCONCEPTOS.Item("B2%N").Total = 0              '<-- Base 2 por ciento sobre nomina (Letra N)
            mCONCEPTOS.Item("BIETU").Total = 0              '<-- Base IETU 
            For Each lCon In mCONCEPTOS

                ' The key and Conceptos2pSn (spaces removed) are both wrapped in commas, so only a
                ' whole key matches ("5" matches neither "51" nor "15") and the last key needs no
                ' trailing comma.
                lStr1 = lCon.Clave.Trim & ","

                ' The test passes whenever the key is listed and the other three conditions hold.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & lStr1) And lCon.TipoConcepto.Trim = "P" And lCon.Total <> 0 And lCon.Totaliza Then
                    With mCONCEPTOS.Item("2%SN")
                        ' Each qualifying concept adds its total times the configured factor. If
                        ' the factor is 0.02, a concept totalling 5000 adds 100 to 2%SN and 5000
                        ' to B2%N.
                        .Total += lCon.Total * gPARAMS02._2PorcientoSobreNomina
                    End With
                    With mCONCEPTOS.Item("B2%N")
                        .Total += lCon.Total
                    End With
                End If

                ' Unlike the 2% test, there is no type, total or Totaliza filter, so any concept
                ' whose key is listed in ConceptosIETU is added.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & lCon.Clave.Trim & ",") Then
                    ' A concept listed in both parameter strings adds to both the 2% totals and
                    ' BIETU.
                    With mCONCEPTOS.Item("BIETU")
                        .Total += lCon.Total
                    End With
                End If

            Next lCon

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

End Class
