' Payroll formulas for one worker and period, all working on a shared concept collection. Each
' function reads the worker, the period and totals already present in the collection, then writes
' its result into the Total of a concept named by key. None of them sets a return value. Errors
' are shown in a message box and swallowed, so the target concept keeps whatever Total it had.
' Order matters: PERC and DEDU must run after the concepts they sum, the net-pay functions after
' PERC and DEDU, and c_EXEN_DEDUCIBLE_ after EXEN. The rules also read the gPARAMS02 parameters
' and the dbTIPOSINTEGRACION table.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MINETRA_GLOBAL
Imports LORVAVEX.ESPIRIT.MINETRA_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Writes PINFP as 5 % of the integrated daily wage times the days worked. Days worked are the
    ''' period days, plus the possible extra trust day, minus the DAUS total.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                ' The month length comes from the period's start date, so a period beginning in a
                ' 31-day month qualifies even if it ends in the next month.
                Dim pDiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                Dim mDiasConfianza As Integer = 0

                ' One extra day is added only when every condition holds: the month has 31 days,
                ' the category starts with "Q", the period closes the month, the worker type
                ' starts with "C", and the PagoConfianza parameter is on. VB's And does not
                ' short-circuit, so every operand is evaluated.
                If pDiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mDiasConfianza = 1

                ' Total is kept as Double here, so fractional absence days count at their
                ' actual value.
                Dim DaUS As Double = CONCEPTOS("DAUS").Total
                ' Example: integrated wage 400, 15 period days, 1 trust day and 2 absence days
                ' give 400 * 14 * 0.05 = 280.
                CONCEPTOS("PINFP").Total = .SueldoIntegrado * (PERIODO.Dias + mDiasConfianza - DaUS) * 0.05 ' 5 % Fijo

            End With
        Catch ex As Exception
            ' The exception is only shown, not rethrown, so the caller carries on with PINFP
            ' unchanged.
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes PROAG, the bonus provision, as the yearly bonus days prorated over the paid days
    ''' (DNOM plus DPEND) at the daily wage. It adds no trust day.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Seniority counts completed years of service, plus one. A worker hired in
            ' December with a period ending the next January gets 0 + 1 = 1.
            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mDiasAnuales As Integer

            Dim mIntegracion As Double


            ' The filter matches worker type and seniority as quoted text, and only the first
            ' matching row is used.
            Dim mrresult As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(mAntiguedad) & "'")
            If mrresult.Length > 0 Then
                mDiasAnuales = mrresult(0)!dias_aguinaldo
                ' The / operator divides as Double, so days/365 is not truncated. Example: 15
                ' bonus days, 15 DNOM days, 0 DPEND and a daily wage of 300 give 15/365 * 15 * 300
                ' ≈ 184.93.
                mIntegracion = (mDiasAnuales / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario

            End If
            ' If no table row matches, mIntegracion keeps its default 0, so PROAG is set to zero
            ' rather than left unchanged.
            CONCEPTOS("PROAG").Total = mIntegracion
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same proration as c_PROAG_PROVISION_AGUINALDO_, but it writes AGUI and counts the extra
    ''' trust day as one more paid day.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDiasConfianza As Integer
            With mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim pDiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                mDiasConfianza = 0
                If pDiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mDiasConfianza = 1

            End With

            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mDiasAnuales As Integer

            Dim mIntegracion As Double

            Dim mrresult As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(mAntiguedad) & "'")
            If mrresult.Length > 0 Then
                mDiasAnuales = CInt(mrresult(0)!dias_aguinaldo)
                ' The trust day is added to the paid days before multiplying. With the 184.93
                ' example above, one trust day raises the result to 15/365 * 16 * 300 ≈ 197.26.
                mIntegracion = (mDiasAnuales / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + mDiasConfianza) * mTRABAJADOR.SueldoDiario

            End If
            CONCEPTOS("AGUI").Total = mIntegracion

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes PVAC with the aguinaldo-style proration but takes the vacation days from the table
    ''' row, trust day included. A missing row gives zero.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDiasConfianza As Integer
            With mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim pDiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                mDiasConfianza = 0
                If pDiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mDiasConfianza = 1

            End With

            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mDiasAnuales As Integer
            Dim mIntegracion As Double

            Dim mrresult As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(mAntiguedad) & "'")
            If mrresult.Length > 0 Then
                mDiasAnuales = mrresult(0)!dias_vacaciones
                mIntegracion = (mDiasAnuales / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + mDiasConfianza) * mTRABAJADOR.SueldoDiario

            End If
            CONCEPTOS("PVAC").Total = mIntegracion

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes PROPV, the vacation premium provision: the prorated vacation days scaled by the row's
    ''' premium percentage. No trust day is added here.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mDiasAnuales As Integer
            Dim mPorcentajePrima As Double
            Dim mIntegracion As Double

            Dim mrresult As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(mAntiguedad) & "'")
            If mrresult.Length > 0 Then
                mDiasAnuales = mrresult(0)!dias_vacaciones
                mPorcentajePrima = mrresult(0)!porcentaje_prima
                ' Example: 12 vacation days, 25 % premium, 15 paid days and a daily wage of 300
                ' give 12/365 * 15 * 300 * 0.25 ≈ 36.99.
                mIntegracion = (mDiasAnuales / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorcentajePrima / 100)

            End If
            CONCEPTOS("PROPV").Total = mIntegracion
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes SAR with the same day base as PINFP (period days plus trust day minus DAUS) but at 2
    ''' %.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim pDiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                Dim mDiasConfianza As Integer = 0
                If pDiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mDiasConfianza = 1

                Dim DaUS As Double = CONCEPTOS("DAUS").Total
                ' Example: integrated wage 400 and 14 net days give 400 * 14 * 0.02 = 112.
                Dim mIntegracion As Double = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mDiasConfianza - DaUS) * (2 / 100)

                CONCEPTOS("SAR").Total = mIntegracion
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets a fixed AYDE amount of 210 for an active worker of type "SAB" in company "003", branch
    ''' "043". For any other worker AYDE is not touched, so it keeps its earlier value.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                If .Activo Then
                    If .TipoTrabajador.Trim = "SAB" Then
                        If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then CONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes PERC as the sum of every totalizing perception. NOGR separately sums the
    ''' perceptions of class "AJUSTE", whether or not they totalize.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both totals are reset first, so running the function twice does not add the same
            ' amounts again.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "P" And concepto.Totaliza Then
                    With mCONCEPTOS("PERC")
                        .Total = .Total + concepto.Total
                    End With
                End If
                ' This check is independent of the one above, so an "AJUSTE" perception that
                ' totalizes counts in both PERC and NOGR.
                If (concepto.TipoConcepto.Trim = "P") And concepto.ClaseCon.Trim = "AJUSTE" Then
                    With mCONCEPTOS("NOGR")
                        .Total = .Total + concepto.Total

                    End With
                End If
            Next concepto
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes DEDU as the sum of every totalizing deduction (type "D"), starting from zero.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "D" And concepto.Totaliza Then
                    With mCONCEPTOS("DEDU")
                        .Total = .Total + concepto.Total
                    End With
                End If
            Next concepto
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Puts net pay (PERC minus DEDU) into exactly one payment concept, chosen by payment type
    ''' compared trimmed and case-insensitive. A type other than the three listed leaves all three
    ''' at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The net is taken before the payment concepts are cleared, so PERC and DEDU must
            ' already be final when this runs.
            Dim _TOTAL As Double = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            CONCEPTOS("CHEQ").Total = 0
            CONCEPTOS("TOTA").Total = 0
            CONCEPTOS("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                CONCEPTOS("TARJ").Total = _TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CONCEPTOS("CHEQ").Total = _TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CONCEPTOS("TOTA").Total = _TOTAL
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does the same as c_CHEQ_NOMINA_ELECTRONICA_, and also records an overdraft whenever there
    ''' are deductions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim _TOTAL As Double = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total

            ' When DEDU is zero nothing is registered and SGIRO keeps its earlier value.
            If CONCEPTOS("DEDU").Total <> 0 Then
                ' CreaSobreGiro receives the worker key, the period sequence, the signed net
                ' amount and the period key.
                Dim SocioGiroFolio As Integer = CLS_CONCEPTO.CreaSobreGiro(TRABAJADOR.Clave.Trim, PERIODO.SecuenciaActual, _TOTAL, PERIODO.Clave.Trim)
                ' SGIRO holds the shortfall as a positive amount: a net of -150 gives SGIRO 150,
                ' and any non-negative net gives 0. The payment concept below still receives the
                ' negative net.
                If _TOTAL < 0 Then
                    Dim TotalSobreGiro As Double = _TOTAL * (-1)
                    CONCEPTOS("SGIRO").Total = TotalSobreGiro
                Else : CONCEPTOS("SGIRO").Total = 0
                End If
            End If

            CONCEPTOS("CHEQ").Total = 0
            CONCEPTOS("TOTA").Total = 0
            CONCEPTOS("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                CONCEPTOS("TARJ").Total = _TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CONCEPTOS("CHEQ").Total = _TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CONCEPTOS("TOTA").Total = _TOTAL
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque payment only, CHEQ1 is PERC minus concepts 51, 59, 65 and REDO. For other
    ''' payment types CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                CONCEPTOS("CHEQ1").Total = CONCEPTOS("PERC").Total - (CONCEPTOS("51").Total + CONCEPTOS("59").Total + CONCEPTOS("65").Total + CONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only cash-paid workers get TOTA set to PERC minus DEDU. For everyone else TOTA keeps its
    ''' current value.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the exempt part of the perceptions into EXEN.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TotalExento As Double = 0

            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so the test is (perception with a nonzero total) or
                ' key "49". Concept 49 adds its exempt part whatever its type or total.
                If concepto.TipoConcepto.Trim = "P" And concepto.Total <> 0 Or (concepto.Clave.Trim = "49") Then TotalExento += concepto.Exento
            Next concepto

            mCONCEPTOS("EXEN").Total = TotalExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible share (EXDED) and the rest (EXNDE), using the FactorSubcidio
    ''' parameter read as a percentage.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dblEXDED, dblEXNDE, FactorEXEN As Double
            ' With a zero factor neither output is written, so EXDED and EXNDE keep their earlier
            ' values.
            If gPARAMS02.FactorSubcidio <> 0 Then
                FactorEXEN = gPARAMS02.FactorSubcidio / 100
                ' Example: EXEN 1000 with a factor of 53 gives EXDED 530 and EXNDE 470.
                dblEXDED = CONCEPTOS("EXEN").Total * FactorEXEN
                dblEXNDE = CONCEPTOS("EXEN").Total - dblEXDED
                CONCEPTOS("EXDED").Total = dblEXDED
                CONCEPTOS("EXNDE").Total = dblEXNDE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Groups the taxed part of every concept by its Reglamento value. Concepts with any other
    ''' value are ignored.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dbl_PGR1, dbl_PGR2, dbl_PGR3 As Double
            dbl_PGR1 = 0 : dbl_PGR2 = 0 : dbl_PGR3 = 0
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                ' Note the mapping: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3.
                Select Case concepto.Reglamento
                    Case Is = 79
                        dbl_PGR3 += concepto.Gravado
                    Case Is = 80
                        dbl_PGR1 += concepto.Gravado
                    Case Is = 86
                        dbl_PGR2 += concepto.Gravado
                End Select
            Next concepto
            mCONCEPTOS("PGR1").Total = dbl_PGR1
            mCONCEPTOS("PGR2").Total = dbl_PGR2
            mCONCEPTOS("PGR3").Total = dbl_PGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the base for the payroll tax (B2%N) and the tax itself (2%SN) from the perceptions
    ''' listed in Conceptos2pSn. It also builds BIETU from the concepts listed in ConceptosIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cComas As String
            ' All three outputs are reset first, because the loop adds to them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                cComas = "," & concepto.Clave.Trim & ","
                ' InStr returns a position, and any nonzero position counts as True. The key is
                ' searched between commas in the list, also wrapped in commas with its spaces
                ' removed, so only a whole key matches and the last entry needs no comma.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", cComas) And concepto.TipoConcepto.Trim = "P" And concepto.Total <> 0 And concepto.Totaliza Then
                    With mCONCEPTOS("2%SN")
                        ' The total is multiplied by the parameter as stored. With a parameter of
                        ' 0.03, a perception of 2000 adds 60 to 2%SN and 2000 to B2%N.
                        .Total += (concepto.Total * gPARAMS02._2PorcientoSobreNomina)

                    End With
                    With mCONCEPTOS("B2%N")
                        .Total += concepto.Total
                    End With
                End If
                ' The IETU list is searched the same way, so only a whole key counts.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", cComas) Then
                    ' Unlike the payroll-tax list, the only test here is membership in the list,
                    ' so deductions, zero totals and non-totalizing concepts are added too.
                    With mCONCEPTOS("BIETU")
                        .Total += concepto.Total
                    End With
                End If
            Next concepto
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function


End Class
