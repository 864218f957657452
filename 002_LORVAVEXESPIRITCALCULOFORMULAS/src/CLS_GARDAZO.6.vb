' Computes payroll concepts for one worker and period, each method reading and writing entries of
' the shared concept collection keyed by code. Day counters (vacation, worked, pending, leave,
' absence and disability days) come either from values captured by hand or from worker fields and
' filters on global absence, leave and disability tables. Amount methods build the social-welfare
' exemption, trim or round the net pay and derive the net. Several methods read totals that others
' write (DPXP feeds DVIG, the day counters feed 49, DINCAP and DIASM feed the check in DIRT), so
' results depend on the order in which the caller runs them. Any exception is shown in a message
' box and swallowed, leaving the concepts as they were when it was raised.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_GARDAZO
    'Implements I_FORMULARIO

    '----------------------------------------------------------------------
    'GLOBAL D_67_AJUSTE_SUELDO_NETO_
    '----------------------------------------------------------------------
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS

            ' Takes the first nonzero capture in the order Cap1, Cap2, Cap3; with Cap1=0, Cap2=150
            ' and Cap3=200 the total becomes 150. If all three are zero the total keeps whatever
            ' it already held.
            If c("67").Cap1 <> 0 Then
                c("67").Total = c("67").Cap1
            ElseIf c("67").Cap2 <> 0 Then
                c("67").Total = c("67").Cap2
            ElseIf c("67").Cap3 <> 0 Then
                c("67").Total = c("67").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL D_68_ANTICIPO_AGUINALDO_
    '----------------------------------------------------------------------
    Public Function d_68_ANTICIPO_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS

            ' Only a captured concept is set, and then from Cap1 even when Cap1 is zero; otherwise
            ' the total is left untouched.
            If c("68").Capturado Then
                c("68").Total = c("68").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_68_ANTICIPO_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL D_69_OTROS_DESCUENTOS_
    '----------------------------------------------------------------------
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS

            ' Same first-nonzero rule as concept 67: Cap1, then Cap2, then Cap3, and the total is
            ' left unchanged when all are zero.
            If c("69").Cap1 <> 0 Then
                c("69").Total = c("69").Cap1
            ElseIf c("69").Cap2 <> 0 Then
                c("69").Total = c("69").Cap2
            ElseIf c("69").Cap3 <> 0 Then
                c("69").Total = c("69").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL D_AJUS_AJUSTES_
    '----------------------------------------------------------------------
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS, dec As Integer
        Try
            c = mCONCEPTOS

            ' Cash payments adjust TOTA and other payments adjust CHEQ; the comparison ignores
            ' case and surrounding spaces of the payment type.
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                ' The carried-over adjustment is added before truncating toward zero, so the
                ' fraction moves into AJUS. Example: TOTA 1234.56 plus 0.30 gives 1234.86, dec
                ' 1234, AJUS 0.86, TOTA 1234.
                dec = Decimal.Truncate(c("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                c("AJUS").Total = (c("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - dec 'Calcular el ajuste al neto
                c("TOTA").Total = dec
                ' The stripped fraction is added to deductions, so deductions grow by the same
                ' amount the cash total lost.
                c("DEDU").Total += c("AJUS").Total
            Else
                ' Same truncation as the cash branch, applied to the CHEQ total instead of TOTA.
                dec = Decimal.Truncate(c("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                c("AJUS").Total = (c("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - dec
                c("CHEQ").Total = dec
                c("DEDU").Total += c("AJUS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL D_REDO_REDONDEO_
    '----------------------------------------------------------------------
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS, dec As Double, red As Double
        Try
            c = mCONCEPTOS
            ' Only cash payments are rounded; for any other payment type REDO, TOTA and DEDU are
            ' not touched.
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                ' Math.Round with no mode rounds a midpoint to the even integer, so 1234.5 gives
                ' 1234 and 1235.5 gives 1236.
                red = Math.Round(c("TOTA").Total, 0)
                ' The difference is negative when the total rounds up. Example: 1234.56 rounds to
                ' 1235, leaving -0.44, so REDO is -0.44 and DEDU drops by 0.44.
                dec = c("TOTA").Total - red 'Obtener los decimales.
                dec = Math.Round(dec, 2)
                c("REDO").Total = dec 'Hay que redondear el neto al entero más próximo, queda en el concepto de REDONDEO.
                c("TOTA").Total = red
                c("DEDU").Total += c("REDO").Total
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_49_PrevisionSocial
    '----------------------------------------------------------------------
    Public Function c_49_PrevisionSocial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS, dias As Integer, exento As Double, salario_minimo As Double, topeExento As Double
        Dim s As Object, tr As CLS_TRABAJADORc, p As CLS_PERIODO
        Try
            tr = mTRABAJADOR
            p = mPERIODO
            c = mCONCEPTOS

            ' Adds worked, vacation, pending and paid-leave days, so those counters must already
            ' hold this period's values. Example: 10 + 3 + 0 + 2 gives 15 days.
            dias = c("DVIG").Total + c("DVAC").Total + c("DPEND").Total + c("DICG").Total
            salario_minimo = MOD_FUNCIONES.GetSalarioMinimo_(tr, p)
            ' The exempt cap is minimum wage times those days, truncated to whole units. Example:
            ' 200.5 * 15 = 3007.5, which becomes 3007.
            topeExento = salario_minimo * dias
            topeExento = Decimal.Truncate(topeExento)

            ' Adds each listed concept's total onto whatever concept 49 already holds, so running
            ' this twice on the same collection counts the concepts twice.
            For Each s In gPARAMS02.ConceptosPrevisionSocial
                c("49").Total += c(s).Total
            Next

            ' The exempt part is the smaller of the total and the cap. Example: a total of 3500
            ' against a cap of 3007 gives 3007 exempt and 493 taxed.
            exento = IIf(c("49").Total <= topeExento, c("49").Total, topeExento)
            c("EX49").Total = exento
            c("EXEN").Total += c("EX49").Total
            ' Only the amount above the cap goes into PGR1, and it matches the Gravado value
            ' stored on concept 49 below.
            c("PGR1").Total += c("49").Total - c("EX49").Total
            c("49").Exento = exento
            c("49").Gravado = c("49").Total - c("49").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PrevisionSocial : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DVAC_DiasVacaciones
    '----------------------------------------------------------------------
    Public Function c_DVAC_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_CONCEPTO
        Try
            c = mCONCEPTOS("DVAC")
            ' A captured value takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all are
            ' zero.
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            Else
                ' Without a capture the worker's vacation days are used, with negative values
                ' clamped to 0.
                c.Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasVacaciones : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DPXP_DiasPermisoPaternidad
    '----------------------------------------------------------------------
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS, fin As DateTime, inicio As DateTime, dias As Integer, arr() As DataRow, sel As String, t As CLS_TRABAJADORc, p As CLS_PERIODO
        Try
            t = mTRABAJADOR : c = mCONCEPTOS : p = mPERIODO
            dias = 0
            ' A captured value is taken from Cap1 only, and the table lookup is skipped.
            If c("DPXP").Capturado Then
                c("DPXP").Total = c("DPXP").Cap1
            Else
                ' A parameter value of "A" selects the period's cut-off window; any other value
                ' selects the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    inicio = p.FechaCorteInicial
                    fin = p.FechaCorteFinal
                Else
                    inicio = p.FechaInicial
                    fin = p.FechaFinal
                End If
                ' A worker whose last movement falls inside the window is counted only from that
                ' movement date onward.
                If t.FechaUltimoMov >= inicio And t.FechaUltimoMov <= fin Then
                    inicio = t.FechaUltimoMov
                End If
                ' The filter matches the trimmed worker key, dates within the window written as
                ' day/month/year, and type PP in the leave table.
                sel = "(cve146='" + t.Clave.Trim + "') and (fha194>='" + Format(inicio, "dd/MM/yyyy") + "' and fha194<='" + Format(fin, "dd/MM/yyyy") + "') and (tipo ='PP')"
                arr = gdtAUSENTISMOSc.Select(sel)
                ' The count of matching rows becomes the day count and is written to Cap1 as well
                ' as Total, so Cap1 mirrors the computed value.
                dias = arr.Length
                c("DPXP").Cap1 = dias
                c("DPXP").Total = dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DPEND_DiasPendientes
    '----------------------------------------------------------------------
    Public Function c_DPEND_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_CONCEPTO
        Try
            c = mCONCEPTOS("DPEND")
            ' Only a captured value is used, taking the first nonzero capture or 0; without a
            ' capture the total keeps its existing value.
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPEND_DiasPendientes : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DVIG_DiasTrabajados
    '----------------------------------------------------------------------
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dias As Integer, vacaciones As Integer, permisos As Integer
        Dim c As CLS_CONCEPTO
        Try
            c = mCONCEPTOS("DVIG")
            ' A captured value takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all are
            ' zero.
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            Else
                dias = mTRABAJADOR.DiasTrabajados
                vacaciones = mTRABAJADOR.DiasVacaciones
                permisos = mTRABAJADOR.DiasPermiso
                ' Reads the DPXP total, so paternity days must already be computed for this
                ' worker. Example: 15 worked days minus 3 vacation, 1 permit and 2 paternity days
                ' gives 9.
                dias = dias - vacaciones - permisos - mCONCEPTOS("DPXP").Total
                mCONCEPTOS("DVIG").Total = dias
                ' A negative day count is clamped to 0; the clamp reads c.Total after the value
                ' has been stored through the collection.
                c.Total = IIf(c.Total > 0, c.Total, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajados : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_NETO_NetoDeNomina
    '----------------------------------------------------------------------
    Public Function c_NETO_NetoDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_CONCEPTO
        Try
            c = mCONCEPTOS("NETO")
            ' A captured net replaces the total only when Cap1 is nonzero; a zero capture leaves
            ' the existing total.
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                End If
            Else
                ' The net is perceptions minus deductions as they stand now, so DEDU changes made
                ' by the rounding and adjustment methods count only if those ran earlier.
                c.Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajados : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DAUS_DiasAusentismo
    '----------------------------------------------------------------------
    Public Overridable Function c_DAUS_DiasAusentismo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim inicio As DateTime, c As CLS_COLLECTION_CONCEPTOS, dias As Integer, arr() As DataRow, sel As String, t As CLS_TRABAJADORc, p As CLS_PERIODO
        Try
            t = mTRABAJADOR : c = mCONCEPTOS : p = mPERIODO
            dias = 0
            ' This window check uses the period's own dates, while the end of the filter below is
            ' always the cut-off end date; outside the period, counting starts at the cut-off
            ' start.
            If t.FechaUltimoMov >= mPERIODO.FechaInicial And t.FechaUltimoMov <= mPERIODO.FechaFinal Then
                inicio = t.FechaUltimoMov
            Else
                inicio = p.FechaCorteInicial
            End If
            ' Types F, S and R are matched in the absences table between the chosen start and the
            ' cut-off end.
            sel = "(cve146='" + t.Clave.Trim + "') and (fha194>='" + Format(inicio, "dd/MM/yyyy") + "' and fha194<='" + Format(p.FechaCorteFinal, "dd/MM/yyyy") + "') and (tipo in ('F','S','R'))"
            arr = gdtFALTAS.Select(sel)
            dias = arr.Length
            ' Stored as a negative day count. Example: 2 matching rows give -2.
            c("DAUS").Total = dias * -1
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismo: " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DSOL_DiasSolidario
    '----------------------------------------------------------------------
    Public Overridable Function c_DSOL_DiasSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim inicio As DateTime, c As CLS_COLLECTION_CONCEPTOS, dias As Integer, arr() As DataRow, sel As String, t As CLS_TRABAJADORc, p As CLS_PERIODO
        Try
            t = mTRABAJADOR : c = mCONCEPTOS : p = mPERIODO
            dias = 0
            ' Picks the start date the same way as the absence-day count: the last movement date
            ' inside the period, otherwise the cut-off start.
            If t.FechaUltimoMov >= mPERIODO.FechaInicial And t.FechaUltimoMov <= mPERIODO.FechaFinal Then
                inicio = t.FechaUltimoMov
            Else
                inicio = p.FechaCorteInicial
            End If
            ' Only type O rows in the absences table count here, and the result is stored as
            ' negative days.
            sel = "(cve146='" + t.Clave.Trim + "') and (fha194>='" + Format(inicio, "dd/MM/yyyy") + "' and fha194<='" + Format(p.FechaCorteFinal, "dd/MM/yyyy") + "') and (tipo ='O')"
            arr = gdtFALTAS.Select(sel)
            dias = arr.Length
            c("DSOL").Total = dias * -1
        Catch ex As Exception
            MessageBox.Show("c_DSOL_DiasSolidario : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DIPE_DiasPermisoSinGoce
    '----------------------------------------------------------------------
    Public Overridable Function c_DIPE_DiasPermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim inicio As DateTime, c As CLS_COLLECTION_CONCEPTOS, dias As Integer, arr() As DataRow, sel As String, t As CLS_TRABAJADORc, p As CLS_PERIODO
        Try
            t = mTRABAJADOR : c = mCONCEPTOS : p = mPERIODO
            dias = 0
            If t.FechaUltimoMov >= mPERIODO.FechaInicial And t.FechaUltimoMov <= mPERIODO.FechaFinal Then
                inicio = t.FechaUltimoMov
            Else
                inicio = p.FechaCorteInicial
            End If
            ' Type P rows in the absences table, counted over the same window and stored as
            ' negative days.
            sel = "(cve146='" + t.Clave.Trim + "') and (fha194>='" + Format(inicio, "dd/MM/yyyy") + "' and fha194<='" + Format(p.FechaCorteFinal, "dd/MM/yyyy") + "') and (tipo ='P')"
            arr = gdtFALTAS.Select(sel)
            dias = arr.Length
            c("DIPE").Total = dias * -1
        Catch ex As Exception
            MessageBox.Show("c_DIPE_DiasPermisoSinGoce: " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DICG_DiasPermisoConGoce
    '----------------------------------------------------------------------
    Public Overridable Function c_DICG_DiasPermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim inicio As DateTime, c As CLS_COLLECTION_CONCEPTOS, dias As Integer, arr() As DataRow, sel As String, t As CLS_TRABAJADORc, p As CLS_PERIODO
        Try
            t = mTRABAJADOR : c = mCONCEPTOS : p = mPERIODO
            dias = 0
            If t.FechaUltimoMov >= mPERIODO.FechaInicial And t.FechaUltimoMov <= mPERIODO.FechaFinal Then
                inicio = t.FechaUltimoMov
            Else
                inicio = p.FechaCorteInicial
            End If
            ' Type C rows come from the leave table rather than the absences table, and unlike the
            ' other day counters this count stays positive.
            sel = "(cve146='" + t.Clave.Trim + "') and (fha194>='" + Format(inicio, "dd/MM/yyyy") + "' and fha194<='" + Format(p.FechaCorteFinal, "dd/MM/yyyy") + "') and (tipo ='C')"
            ' This total feeds the day sum for concept 49 and can be reset to 0 by the disability
            ' check.
            arr = gdtAUSENTISMOSc.Select(sel)
            dias = arr.Length
            c("DICG").Total = dias
        Catch ex As Exception
            MessageBox.Show("c_DICG_DiasPermisoConGoce: " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DDESC_DiasDescanso
    '----------------------------------------------------------------------
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_CONCEPTO
        Try
            c = mCONCEPTOS("DDESC")
            ' Captured values follow the first-nonzero rule; otherwise the worker's rest days are
            ' used as given, without clamping.
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            Else
                c.Total = mTRABAJADOR.DiasDescanso
            End If
            ' Day counters carry no exempt or taxed amount, so both are reset on every run.
            c.Exento = 0
            c.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDescanso : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DINC_DiasIncapacidadGeneral
    '----------------------------------------------------------------------
    Public Function c_DINC_DiasIncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dias As Integer, c As CLS_CONCEPTO, arreglo() As DataRow
        Try
            c = mCONCEPTOS("DINCAP")
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            Else
                ' No date filter is applied: every row with classification E for this worker key
                ' counts, and the key is not trimmed here.
                arreglo = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave + "' and clasificacion='E'")
                If Not arreglo Is Nothing Then
                    dias = arreglo.Length
                End If
                ' Stored as negative days, and read back as negative by the check in the
                ' risk-disability method.
                c.Total = dias * -1
            End If
            c.Exento = 0
            c.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("c_DINC_DiasIncapacidadGeneral : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DIMA_DiasIncapacidadMaternidad
    '----------------------------------------------------------------------
    Public Function c_DIMA_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dias As Integer, c As CLS_CONCEPTO, arreglo() As DataRow
        Try
            c = mCONCEPTOS("DIASM")
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            Else
                ' Classification M rows for the worker are counted with no date filter and stored
                ' as negative days.
                arreglo = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave + "' and clasificacion='M'")
                If Not arreglo Is Nothing Then
                    dias = arreglo.Length
                End If
                c.Total = dias * -1
            End If
            c.Exento = 0
            c.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("c_DIMA_DiasIncapacidadMaternidad : " + ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    'GLOBAL C_DIRT_DiasIncapacidadRiesgo
    '----------------------------------------------------------------------
    Public Function c_DIRT_DiasIncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dias As Integer, c As CLS_CONCEPTO, arreglo() As DataRow, m As Integer
        Try
            c = mCONCEPTOS("DIAST")
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            Else
                arreglo = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave + "' and clasificacion='T'")
                If Not arreglo Is Nothing Then
                    dias = arreglo.Length
                End If
                ' For every worker type except "SA" the count is capped at 15. Example: 20 rows
                ' give 15, which is stored as -15.
                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" Then
                    dias = IIf(dias <= 15, dias, 15)
                End If
                c.Total = dias * -1
            End If
            ' Adds the three disability totals, all stored as negatives, so the maternity and
            ' general counts must already be computed. This check runs whether or not the value
            ' was captured.
            m = mCONCEPTOS("DIAST").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total
            ' When disability days cover all worked days, absence, unpaid-leave and paid-leave
            ' days are cleared. Example: -5 + -4 + 0 = -9, and 9 >= DVIG of 9 clears them.
            If (m * -1) >= mCONCEPTOS("DVIG").Total Then
                mCONCEPTOS("DAUS").Total = 0
                mCONCEPTOS("DIPE").Total = 0
                mCONCEPTOS("DICG").Total = 0
            End If
            c.Exento = 0
            c.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("c_DIRT_DiasIncapacidadRiesgo : " + ex.Message)
        End Try
    End Function

End Class
