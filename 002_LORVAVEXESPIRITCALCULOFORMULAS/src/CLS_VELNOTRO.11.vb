' Computes payroll concepts for one worker and one period. Each method reads values from the
' concept collection, the worker and the period, then writes its result into the Total of one or
' more concepts looked up by key. The provision methods work out seniority in years and fetch day
' counts from dbTIPOSINTEGRACION, while the summary methods fold the other concepts into PERC,
' NOGR, DEDU, EXEN and the PGR totals. Later methods read totals set by earlier ones, so PERC and
' DEDU must be computed before the net-pay routing, and EXEN before c_EXEN_DEDUCIBLE_. None of the
' methods declares a return type or returns a value, so callers get Nothing and results travel
' only through the concept Totals. Any exception is shown in a message box and swallowed, which
' leaves the target concept with whatever value it already held.
Imports CALCULO
Imports MINETRA.FUNCIONES

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

#Region "Formulas"

    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' comp adds one day when the period category starts with S and is 0
                        ' otherwise. IIf evaluates both branches and returns Object, which is
                        ' converted here to Integer.
                        Dim comp As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                        Dim l_MesDias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim l_ConfianzaDias As Integer = 0
                        ' One extra day is counted only when all five conditions hold: the period
                        ' starts in a 31-day month, the category starts with Q, the period is
                        ' flagged as month end, the trimmed worker type starts with C, and
                        ' gPARAMS02.PagoConfianza is on. VB's And evaluates every operand, so each
                        ' one is read even when an earlier one is already false.
                        If l_MesDias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            l_ConfianzaDias = 1
                        End If

                        ' CInt rounds a fractional DAUS total to the nearest integer, sending
                        ' halves to the even number, so 2.5 becomes 2 days.
                        Dim dausDias As Integer = CInt(mCONCEPTOS.Item("DAUS").Total)

                        ' The day count is period days plus comp plus the extra day minus the DAUS
                        ' days, multiplied by the integrated wage and 0.05. Example: wage 400, 15
                        ' days, comp 0, extra day 1 and DAUS 2 give 14 days and 400 * 14 * 0.05 =
                        ' 280. If DAUS exceeds the other days, the result is negative.
                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * ((mPERIODO.Dias + comp + l_ConfianzaDias) - dausDias) * 0.05
                    End With
                End With
            End With
        Catch err As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & err.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                'DAGUI
                'se calculan los dias de aguinaldo
                Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_aguinaldo As Integer
                Dim dpagui As Double = 0
                ' Only full years worked up to the period end are counted.
                ' Hired in December with a period ending the next January gives 0, plus 1, so
                ' seniority 1. The lookup needs an exact row for worker type and seniority,
                ' otherwise the provision stays 0.
                Dim fa() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                ' If several rows match the same type and seniority, only the first is used.
                If fa.Length > 0 Then
                    dias_aguinaldo = fa(0).Item("dias_aguinaldo")
                    ' VB's / is floating-point division, so the yearly fraction is not truncated.
                    ' Example: 15 bonus days, DNOM 15, DPEND 0 and daily wage 300 give 15 / 365 *
                    ' 15 * 300 ≈ 184.93. This variant counts neither SEPD nor the extra day.
                    dpagui = (dias_aguinaldo / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                ' PROAG is written even when no row matched, so it is reset to 0 rather than
                ' keeping an earlier value.
                .Item("PROAG").Total = dpagui
            End With
        Catch err As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & err.Message)
        End Try
    End Function

    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim comp As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                        Dim l_MesDias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim l_ConfianzaDias As Integer = 0
                        If l_MesDias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            l_ConfianzaDias = 1
                        End If


                        ' Seniority is completed years up to the period's final date plus one, so
                        ' a worker in their first year looks up the row with seniority 1.
                        Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim dias_aguinaldo As Integer
                        Dim dpagui As Double = 0
                        Dim fa() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                        If fa.Length > 0 Then
                            dias_aguinaldo = fa(0).Item("dias_aguinaldo")
                            ' Unlike c_PROAG_PROVISION_AGUINALDO_, the day base here adds SEPD and
                            ' the extra day from the 31-day rule. Example: 15 bonus days, DNOM 15,
                            ' SEPD 0, DPEND 0, extra day 1 and daily wage 300 give 15 / 365 * 16 *
                            ' 300 ≈ 197.26.
                            dpagui = (dias_aguinaldo / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + l_ConfianzaDias) * mTRABAJADOR.SueldoDiario
                        End If
                        ' AGUI is overwritten with 0 when no row matched.
                        mCONCEPTOS.Item("AGUI").Total = dpagui
                    End With
                End With
            End With
        Catch err As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & err.Message)
        End Try
    End Function

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim comp As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                        Dim l_MesDias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim l_ConfianzaDias As Integer = 0
                        If l_MesDias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            l_ConfianzaDias = 1
                        End If

                        'DVACA
                        'se calculan los dias de vacaciones
                        Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim dias_vacaciones As Integer
                        Dim dpvac As Double = 0
                        ' The filter needs an exact match on the trimmed worker type and on this
                        ' seniority value, otherwise no vacation days are found and the provision
                        ' stays 0.
                        Dim fa() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                        If fa.Length > 0 Then
                            dias_vacaciones = fa(0).Item("dias_vacaciones")
                            ' This uses the same day base as AGUI, including SEPD and the extra
                            ' day, but scaled by vacation days. Example: 12 vacation days, a base
                            ' of 16 days and daily wage 300 give 12 / 365 * 16 * 300 ≈ 157.81.
                            dpvac = (dias_vacaciones / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + l_ConfianzaDias) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("PVAC").Total = dpvac
                    End With
                End With
            End With
        Catch err As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & err.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim comp As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                'DVACA
                'se calculan los dias de vacaciones
                Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_vacaciones As Integer
                Dim porcentaje_prima As Double
                Dim dpvac As Double = 0
                ' Both the vacation days and the premium percentage come from the same first
                ' matching row.
                Dim fa() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If fa.Length > 0 Then
                    dias_vacaciones = fa(0).Item("dias_vacaciones")
                    porcentaje_prima = fa(0).Item("porcentaje_prima")
                    ' The day base is DNOM, SEPD and DPEND without the extra day, and
                    ' porcentaje_prima is applied as a percentage. Example: 12 days, a base of 15,
                    ' daily wage 300 and 25 percent give 12 / 365 * 15 * 300 * 0.25 ≈ 36.99.
                    dpvac = (dias_vacaciones / 365) * (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
                End If
                .Item("PROPV").Total = dpvac
            End With
        Catch err As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & err.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim comp As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

                        Dim l_MesDias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim l_ConfianzaDias As Integer = 0
                        If l_MesDias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            l_ConfianzaDias = 1
                        End If

                        Dim dausDias As Integer = CInt(mCONCEPTOS.Item("DAUS").Total)

                        ' The day count is the same as in the PINFP formula, with 0.02 as the
                        ' factor. Example: wage 400 and 14 net days give 400 * 14 * 0.02 = 112.
                        Dim dsar As Double = mTRABAJADOR.SueldoIntegrado * ((mPERIODO.Dias + comp + l_ConfianzaDias) - dausDias) * 0.02

                        mCONCEPTOS.Item("SAR").Total = dsar
                    End With
                End With
            End With
        Catch err As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & err.Message)
        End Try
    End Function

    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' AYDE gets the fixed amount only for active workers of type SAB in company
                    ' 003 and branch 043, and the comparisons are exact and case-sensitive after
                    ' trimming. In every other case AYDE is not touched and keeps any earlier
                    ' value.
                    If .Activo = True Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                '$200 + 5% iva = $210
                                mCONCEPTOS.Item("AYDE").Total = 210
                            End If
                        End If
                    End If
                End With
            End With
        Catch err As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & err.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both totals are zeroed first because the loop accumulates with +=; without this,
            ' running the method twice would double them.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each p As CLS_CONCEPTO In mCONCEPTOS
                ' Perceptions flagged Totaliza feed PERC, and a perception of class AJUSTE also
                ' feeds NOGR, so one concept can count in both.
                If p.TipoConcepto.Trim = "P" And p.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += p.Total
                End If
                If p.TipoConcepto.Trim = "P" And p.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += p.Total
                End If
            Next
        Catch err As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & err.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' DEDU is cleared before the loop for the same reason as PERC, since the loop adds to
            ' it.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each p As CLS_CONCEPTO In mCONCEPTOS
                If p.TipoConcepto.Trim = "D" And p.Totaliza = True Then mCONCEPTOS.Item("DEDU").Total += p.Total
            Next
        Catch err As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & err.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is PERC minus DEDU, so c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must
                ' run before this method.
                Dim l_NETO As Double = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' All three payment concepts are cleared first, then the net goes to exactly one
                ' of them according to payment type, compared case-insensitively. Any other
                ' payment type leaves all three at 0.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = l_NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = l_NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = l_NETO
                End If
            End With
        Catch err As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & err.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim l_NETO As Double = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total

                        ' The overdraft is recorded only when DEDU is non-zero, and SGIRO then
                        ' holds the shortfall as a positive amount. For example, PERC 1000 and
                        ' DEDU 1200 give a net of -200 and SGIRO 200. When DEDU is 0, SGIRO is
                        ' left unchanged.
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            'crea sobre giro
                            Dim SGIRO As Integer = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, l_NETO, mPERIODO.Clave.Trim)
                            If l_NETO < 0 Then
                                Dim negativo As Double = l_NETO * (-1)
                                mCONCEPTOS.Item("SGIRO").Total = negativo
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If

                        End If


                        ' The net is routed as in c_CHEQ_NOMINA_ELECTRONICA_ even when it is
                        ' negative, so the example above puts -200 into the chosen payment
                        ' concept.
                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0

                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = l_NETO
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = l_NETO
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = l_NETO
                        End If
                    End With
                End With
            End With
        Catch err As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & err.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card and cheque payments get CHEQ1. For other payment types CHEQ1 is not reset
            ' and keeps its prior value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' CHEQ1 is PERC minus concepts 51, 59, 65 and REDO, not minus DEDU.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch err As Exception
            MessageBox.Show("c_CHEQ1_ : " & err.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' TOTA is overwritten only for cash payment and is not cleared for other types.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch err As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & err.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_exento As Double = 0
            For Each c As CLS_CONCEPTO In mCONCEPTOS
                ' Exempt amounts come from perceptions with a non-zero total, plus concept 49
                ' whatever its type or total. A concept that meets both conditions is still added
                ' only once.
                If (c.TipoConcepto.Trim = "P" And c.Total <> 0) Or c.Clave.Trim = "49" Then
                    l_exento += c.Exento
                End If
            Next
            ' The sum is built in a local variable, so each run replaces EXEN instead of adding to
            ' it.
            mCONCEPTOS.Item("EXEN").Total = l_exento
        Catch err As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & err.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A FactorSubcidio of 0 skips the split and leaves EXDED and EXNDE untouched;
                ' otherwise it is read as a percentage of EXEN. Example: EXEN 1000 and factor 30
                ' give EXDED 300 and EXNDE 700, which always sum back to EXEN.
                If Not gPARAMS02.FactorSubcidio = 0 Then
                    Dim ded As Double
                    Dim nded As Double
                    Dim factor_subcidio As Double = gPARAMS02.FactorSubcidio / 100
                    ded = mCONCEPTOS.Item("EXEN").Total * factor_subcidio
                    nded = mCONCEPTOS.Item("EXEN").Total - ded
                    .Item("EXDED").Total = ded
                    .Item("EXNDE").Total = nded
                End If
            End With
        Catch err As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & err.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gr1 As Double = 0
            Dim gr2 As Double = 0
            Dim gr3 As Double = 0

            For Each c As CLS_CONCEPTO In mCONCEPTOS
                ' Taxed amounts are grouped by Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to
                ' PGR3, and concepts with any other value are ignored.
                Select Case c.Reglamento
                    Case 80
                        gr1 += c.Gravado
                    Case 86
                        gr2 += c.Gravado
                    Case 79
                        gr3 += c.Gravado
                End Select
            Next

            ' The totals are written from local sums, so each run replaces the earlier totals
            ' rather than adding to them.
            mCONCEPTOS.Item("PGR1").Total = gr1
            mCONCEPTOS.Item("PGR2").Total = gr2
            mCONCEPTOS.Item("PGR3").Total = gr3

        Catch err As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & err.Message)
        End Try
    End Function
#End Region


End Class
