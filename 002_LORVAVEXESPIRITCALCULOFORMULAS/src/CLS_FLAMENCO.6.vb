' Computes payroll concepts for one worker in one period by reading and writing entries of a
' concept collection keyed by code strings, so later functions depend on totals that earlier ones
' set. Deductions 67, 68 and 69 take the first nonzero capture. AJUS and REDO move the fractional
' part of TOTA (cash pay) or CHEQ (other pay) into DEDU. Day counts must be filled in order: DIAS
' and DPXP before DVIG, which subtracts them, and DVIG before DAUS and DINCAP, which subtract
' their captures from it, with the IMSS, INFONAVIT, aguinaldo and vacation provisions last. Each
' function catches its own exceptions and shows them in a message box, so a failure can leave the
' collection partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

#Region "Modificado 2013"

    Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                ' Cap1 wins over Cap2, and Cap2 over Cap3. Example: Cap1 0, Cap2 150 and Cap3 80
                ' give a Total of 150. When all three are zero, Total keeps whatever value it
                ' already had.
                If (.Item("67").Cap1 <> 0) Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf (.Item("67").Cap2 <> 0) Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf (.Item("67").Cap3 <> 0) Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same priority rule as concept 67: the first nonzero of Cap1, Cap2 or Cap3 becomes the Total,
    ''' and the Total is left alone if all three are zero.
    ''' </summary>
    Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("68").Cap1 <> 0) Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf (.Item("68").Cap2 <> 0) Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf (.Item("68").Cap3 <> 0) Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same priority rule for concept 69, with the existing Total kept when no capture is nonzero.
    ''' </summary>
    Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("69").Cap1 <> 0) Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf (.Item("69").Cap2 <> 0) Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf (.Item("69").Cap3 <> 0) Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function

    Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Se realizo modificacion segun flamenco ; ajuste anterior (pagos provisionales)
            ' se querda expresa para que no se olvide como se hizo el ajuste para flamenco.
            With mCONCEPTOS
                Dim Trunc As Integer
                ' The pay type is trimmed and upper-cased before the comparison, and any value
                ' other than EFECTIVO takes the CHEQ branch.
                If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                    ' The previous adjustment is added before truncation, and Decimal.Truncate
                    ' drops the fraction toward zero. Example: TOTA 1234.56 plus 0.30 gives Trunc
                    ' 1234, AJUS 0.86, TOTA 1234 and DEDU + 0.86. For a negative sum of -5.4,
                    ' Trunc is -5 and AJUS is -0.4. A sum outside the Int32 range makes
                    ' Convert.ToInt32 throw, which the Catch reports.
                    Trunc = Convert.ToInt32(Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - Trunc
                    ' TOTA is overwritten only after AJUS has been computed from its original
                    ' value. Reversing these two lines would make AJUS equal to the adjustment
                    ' alone.
                    .Item("TOTA").Total = Trunc
                    ' AQUI APLIQUE EL DESCUENTO
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' Same truncation applied to CHEQ. Example: CHEQ 980.75 with no previous
                    ' adjustment gives CHEQ 980 and AJUS 0.75.
                    Trunc = Convert.ToInt32(Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - Trunc
                    .Item("CHEQ").Total = Trunc
                    '  AQUI APLIQUE EL DESCUENTO
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Redondeo As Double
            Dim redondeo_entero As Double
            With mCONCEPTOS
                ' aqui obtengo en entero 
                If .Item("REDO").Capturado Then
                    .Item("REDO").Total = .Item("REDO").Cap1
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        ' Math.Round with zero digits uses round-half-to-even by default, so 100.5
                        ' becomes 100 and 101.5 becomes 102. Example: TOTA 1234.56 rounds to 1235,
                        ' REDO becomes -0.44, and DEDU is lowered by 0.44.
                        redondeo_entero = Math.Round(.Item("TOTA").Total, 0)
                        Redondeo = .Item("TOTA").Total - redondeo_entero
                        ' The difference is rounded to two decimals so the amount stored in REDO
                        ' and added to DEDU is in whole cents.
                        Redondeo = Math.Round(Redondeo, 2)
                        .Item("REDO").Total = Redondeo
                        ' When the amount rounds up, REDO is negative, so adding it to DEDU
                        ' reduces the deductions.
                        .Item("TOTA").Total = redondeo_entero
                        ' AQUI APLIQUE EL DESCUENTO
                        .Item("DEDU").Total += .Item("REDO").Total
                    Else
                        ' Same rounding applied to CHEQ. Example: 980.25 becomes 980, and REDO is
                        ' 0.25.
                        redondeo_entero = Math.Round(.Item("CHEQ").Total, 0)
                        Redondeo = .Item("CHEQ").Total - redondeo_entero
                        Redondeo = Math.Round(Redondeo, 2)
                        .Item("REDO").Total = Redondeo
                        .Item("CHEQ").Total = redondeo_entero
                        '  AQUI APLIQUE EL DESCUENTO
                        .Item("DEDU").Total += .Item("REDO").Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t_SalarioMinimo As CLS_TRABAJADORc = mTRABAJADOR
            Dim t_Periodo As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' The day count is the sum of the DVIG, DIAS, DPEND and DPXP totals, which must
                ' already be computed. The sum is rounded to an integer.
                Dim t_diasLaborados As Integer = Math.Round(.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total + .Item("DPXP").Total)
                Dim t_salario_multipicacion As Double
                Dim t_salario_minimo As Double
                Dim t_tope As Double
                Dim t_exento_previsionsocial As Double

                ' The exemption cap is the minimum wage times the days counted, truncated.
                ' Example: 200.5 × 15 = 3007.5 gives a cap of 3007.
                t_salario_minimo = GetSalarioMinimo_(t_SalarioMinimo, t_Periodo)
                t_salario_multipicacion = t_salario_minimo * t_diasLaborados
                t_tope = Decimal.Truncate(t_salario_multipicacion)

                ' Each concept listed in the parameters is added onto the existing Total of 49
                ' with +=, so a value already in 49 is kept, and running this function twice
                ' counts the listed concepts twice.
                For Each item As Object In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(item).Total
                Next

                ' The exempt part is the smaller of the 49 total and the cap. Example: a total of
                ' 4000 with a cap of 3007 gives EX49 3007, and PGR1 grows by 993.
                t_exento_previsionsocial = IIf(.Item("49").Total <= t_tope, .Item("49").Total, t_tope)
                .Item("EX49").Total = t_exento_previsionsocial
                ' EXEN and PGR1 are accumulated rather than assigned, so other concepts can
                ' contribute to them as well.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                ' The same exempt and taxable split is also recorded on concept 49 itself.
                .Item("49").Exento = t_exento_previsionsocial
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim t_Periodo As CLS_PERIODO = mPERIODO
            Dim Dias_Vac As Integer = 0
            With mCONCEPTOS
                ' A captured DIAS with Cap1 equal to zero leaves the Total unchanged rather than
                ' setting it to zero.
                If .Item("DIAS").Capturado Then
                    If .Item("DIAS").Cap1 <> 0 Then
                        .Item("DIAS").Total = .Item("DIAS").Cap1
                    End If
                Else
                    ' When DIAS is not captured, the worker's own vacation day count is used, but
                    ' only if it is positive. Otherwise the Total keeps its prior value.
                    Dias_Vac = T_Trabajador.DiasVacaciones()

                    If Dias_Vac > 0 Then
                        .Item("DIAS").Total = Dias_Vac
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim t_CorteFechaInicial As Date
            Dim t_CorteFechaFinal As Date
            Dim t_Periodo As CLS_PERIODO = mPERIODO
            Dim t_dias As Integer = 0
            With mCONCEPTOS
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    ' Parameter value A selects the period's cut dates as the window. Any other
                    ' value uses the period's start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        t_CorteFechaInicial = t_Periodo.FechaCorteInicial
                        t_CorteFechaFinal = t_Periodo.FechaCorteFinal
                    Else
                        t_CorteFechaInicial = t_Periodo.FechaInicial
                        t_CorteFechaFinal = t_Periodo.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, the window starts
                    ' at that date, so earlier absences are not counted.
                    If (t_Trabajador.FechaUltimoMov >= t_CorteFechaInicial) And (t_Trabajador.FechaUltimoMov <= t_CorteFechaFinal) Then
                        t_CorteFechaInicial = t_Trabajador.FechaUltimoMov
                    End If

                    ' The filter matches the worker key, with quotes doubled, together with dates
                    ' inside the window formatted dd/MM/yyyy and absence type PP. Each matching
                    ' row counts as one day.
                    Dim strSQL As String = "(cve146='" & Replace(t_Trabajador.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(t_CorteFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(t_CorteFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    Dim d As DataRow() = gdtAUSENTISMOSc.Select(strSQL)
                    t_dias = d.Length
                    ' Cap1 is also set to the count, so the computed days appear as if captured.
                    .Item("DPXP").Cap1 = t_dias
                    .Item("DPXP").Total = t_dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t_SalarioMinimo As CLS_TRABAJADORc = mTRABAJADOR
            Dim t_Periodo As CLS_PERIODO = mPERIODO
            Dim dvig As Integer = 0
            With mCONCEPTOS
                ' A nonzero Cap1 or a set Capturado flag makes Cap1 the DVIG Total.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else

                    ' When concept 50 is captured, DVIG is fixed at 15 days regardless of the days
                    ' worked.
                    If .Item("50").Capturado Then
                        .Item("DVIG").Total = 15
                    ElseIf gPARAMS02.PagoConfianza Then
                        ' Whichever branch below runs, DVIG equals DiasTrabajados minus the DIAS
                        ' and DPXP totals. Example: 15 − (3 + 0) = 12.
                        If (t_SalarioMinimo.TipoTrabajador.Trim = "CA" Or t_SalarioMinimo.TipoTrabajador.Trim = "CAA") And t_Periodo.IsMesFin Then
                            'el trabajador recibe dos pagos del mes
                            If t_Periodo.Dias >= 15 And t_SalarioMinimo.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = t_SalarioMinimo.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)
                            Else
                                .Item("DVIG").Total = t_SalarioMinimo.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)
                            End If
                        Else
                            .Item("DVIG").Total = t_SalarioMinimo.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)
                        End If
                    Else
                        .Item("DVIG").Total = t_SalarioMinimo.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)
                    End If

                End If

                ' A negative result is clamped to zero, and this also applies to a captured
                ' negative Cap1.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t_SalarioMinimo As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' The captured days are added to the worker's own absence days, and only the
                ' captured part is taken off DVIG. Example: Cap1 2 with DiasAusentismo 1 gives
                ' DAUS 3, and DVIG goes from 12 to 10. DVIG has already been clamped at this
                ' point, so this subtraction can make it negative.
                If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1 + t_SalarioMinimo.DiasAusentismo
                    .Item("DVIG").Total -= .Item("DAUS").Cap1

                Else
                    ' Without a capture, DAUS is just the worker's absence days, and DVIG is not
                    ' reduced.
                    .Item("DAUS").Total = t_SalarioMinimo.DiasAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Rest days are copied from the worker unconditionally, with no capture override.
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured DINCAP uses Cap1 alone, not added to the worker's value, and
                ' subtracts it from DVIG. Without a capture, the worker's incapacity days are used
                ' and DVIG is unchanged.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1

                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t_Periodo As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim salariominimo As Double = gPARAMS02.SalarioMinimoDf
                ' The two caps are 25 and 3 times the minimum wage. Example: a minimum wage of 100
                ' gives caps of 2500 and 300.
                Dim tope As Double = salariominimo * 25
                Dim tope_salarios As Double = salariominimo * 3
                Dim porc_25 As Double
                Dim porc_pss As Double
                Dim porc_PENS As Double
                Dim porc_EXCEDENTE_3SM As Double
                Dim porc_GPVIUD As Double
                Dim porc_GASTOS_MEDICOS As Double
                Dim Guard As Double
                Dim rT As Double
                Dim t_cost_var As Double
                Dim porc_INFO As Double

                Dim dr As DataRow = Nothing

                Dim drs As DataRow() = Nothing
                ' Rows are sorted by FECHA descending and the first one is taken, which is the
                ' latest rate on or before now. If no row matches, every rate stays zero and only
                ' the work-risk component can be nonzero.
                drs = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                If drs.Length > 0 Then
                    dr = drs(0)
                    ' Guard is read from the ivst column and used below as a multiplier of the
                    ' minimum wage, which caps the base for high salaries. It is not a percentage.
                    porc_25 = dr.Item("cfp") ' en este campo esta el porcenytaje de cuota fija enfermedad y maternidad.
                    porc_pss = dr.Item("cpp")
                    porc_PENS = dr.Item("pdp")
                    porc_EXCEDENTE_3SM = dr.Item("crpp")
                    porc_GPVIUD = dr.Item("ivp")
                    porc_GASTOS_MEDICOS = dr.Item("guard")
                    Guard = dr.Item("ivst")

                    ' These three columns default to zero when they are null.
                    porc_INFO = IIf(Not IsDBNull(dr.Item("retiro")), dr.Item("retiro"), 0)
                    t_cost_var = IIf(Not IsDBNull(dr.Item("cvp")), dr.Item("cvp"), 0)
                    rT = IIf(Not IsDBNull(dr.Item("APINF")), dr.Item("APINF"), 0)
                End If

                ' The absence and incapacity totals are converted to Integer, which rounds them.
                ' They must already be computed by the DAUS and DINCAP functions.
                Dim aus As Integer = .Item("DAUS").Total
                Dim dincap As Integer = .Item("DINCAP").Total

                Dim t_importe_25 As Double
                Dim t_importeporsalariominimo As Double

                Dim t_importe_pss As Double
                Dim t_importe_pens As Double
                Dim t_importe_cest As Double
                Dim t_importe_ives As Double
                Dim t_importe_ivps As Double
                Dim t_importe_guarderia As Double

                Dim t_importe_IMSS As Double

                Dim t_IMSS_TRABAJAOR As Double
                ' The work-risk percentage comes from the worker's first employer-registration
                ' row, and it is zero when the worker has none.
                Dim drE_RP() As DataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
                Dim rSTrabajo As Double
                If drE_RP.Length > 0 Then
                    Dim dR_rp As DataRow = drE_RP(0)
                    rSTrabajo = dR_rp("RIESGO_TRABAJO")
                Else
                    rSTrabajo = 0
                End If

                ' The fixed quota is based on the minimum wage, not the worker's salary, over the
                ' period days minus incapacity days. Example: 100 × (15 − 1) × 20.4% = 285.6.
                t_importe_25 = (salariominimo * (t_Periodo.Dias - dincap)) * (porc_25 / 100)

                ' Only the part of the integrated salary above three minimum wages is charged.
                ' Example: 400 − 300 = 100 per day.
                If mTRABAJADOR.SueldoIntegrado > tope_salarios Then
                    t_importe_pss = ((mTRABAJADOR.SueldoIntegrado - tope_salarios) * (t_Periodo.Dias - dincap)) * (porc_pss / 100)
                Else
                    t_importe_pss = 0
                End If

                t_importe_pens = (mTRABAJADOR.SueldoIntegrado * (t_Periodo.Dias - dincap)) * (porc_PENS / 100)
                t_importe_cest = (mTRABAJADOR.SueldoIntegrado * (t_Periodo.Dias - dincap)) * (porc_EXCEDENTE_3SM / 100)
                ' The work-risk component and the components after it exclude both incapacity and
                ' absence days. The earlier components exclude incapacity days only.
                t_importe_IMSS = (mTRABAJADOR.SueldoIntegrado * (t_Periodo.Dias - (dincap + aus))) * (rSTrabajo / 100)
                'NUEVO CALCULO PROVICION 
                If mTRABAJADOR.SueldoIntegrado >= tope Then
                    t_importe_ives = (salariominimo * Guard) * (t_Periodo.Dias - (dincap + aus)) * (porc_GPVIUD / 100)
                Else
                    t_importe_ives = (mTRABAJADOR.SueldoIntegrado * (t_Periodo.Dias - (dincap + aus))) * (porc_GPVIUD / 100)
                End If

                t_importe_guarderia = (mTRABAJADOR.SueldoIntegrado * (t_Periodo.Dias - (dincap + aus))) * (porc_GASTOS_MEDICOS / 100)

                ' The same cap on the daily base applies to the cvp rate component.
                If (mTRABAJADOR.SueldoIntegrado >= tope) Then
                    t_importe_ivps = ((salariominimo * Guard) * (t_Periodo.Dias - (dincap + aus))) * (t_cost_var / 100)
                    t_IMSS_TRABAJAOR = (salariominimo * Guard) * ((.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)) * (rT / 100)
                Else
                    t_importe_ivps = (mTRABAJADOR.SueldoIntegrado * (t_Periodo.Dias - (dincap + aus))) * (t_cost_var / 100)
                    t_IMSS_TRABAJAOR = (mTRABAJADOR.SueldoIntegrado * ((.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total))) * (rT / 100)
                End If

                ' Two components are also stored on their own, besides being included in the
                ' total.
                .Item("PROIV").Total = t_importe_ives
                .Item("PROCV").Total = t_importe_ivps

                ' PIMSP is the sum of the eight employer components computed above.
                .Item("PIMSP").Total = t_importe_25 + t_importe_pss + t_importe_pens + t_importe_cest + t_importe_IMSS + t_importe_ives + t_importe_guarderia + t_importe_ivps

            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim t_dauspinfp As Integer = .Item("DAUS").Total
                ' The provision is 5% of the integrated salary over the period days minus absence
                ' days. Example: 400 × (15 − 2) × 0.05 = 260.
                .Item("PINFP").Total = t_Trabajador.SueldoIntegrado * (mPERIODO.Dias - t_dauspinfp) * 0.05
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim anios As Integer
            With mCONCEPTOS
                ' Seniority counts completed anniversaries plus one. Example: hired in
                ' December with a period ending the next January gives 0 + 1 = 1.
                anios = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dia_aguinaldo As Integer
                Dim ImporteAguinaldo As Double
                ' The integration table is looked up by worker type and seniority. The seniority
                ' is compared as a quoted value.
                Dim drS2 As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & anios & "'")

                ' With no matching row, the amount stays zero and PROAG is set to zero. The
                ' division by 365 uses "/", so it is not an integer division. Example: 15 days ×
                ' 15 days counted × 300 / 365 ≈ 184.93.
                If drS2.Length > 0 Then
                    dia_aguinaldo = drS2(0)("dias_aguinaldo")
                    ImporteAguinaldo = (dia_aguinaldo / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PROAG").Total = ImporteAguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim anios As Integer
                ' Same seniority lookup and formula as PROAG, with the result stored in AGUI
                ' instead.
                anios = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dia_aguinaldo As Integer
                Dim ImporteAguinaldo As Double
                Dim drS2 As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & anios & "'")

                ' With no matching table row, AGUI is set to zero.
                If drS2.Length > 0 Then
                    dia_aguinaldo = drS2(0)("dias_aguinaldo")
                    ImporteAguinaldo = (dia_aguinaldo / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("AGUI").Total = ImporteAguinaldo


            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim anios As Integer
            With mCONCEPTOS
                ' Seniority here is also completed years plus one, looked up with the worker type.
                anios = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dia_vacaciones As Integer
                Dim ImporteVacaciones As Double
                Dim drS2 As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & anios & "'")

                ' The vacation days from the table are prorated over the days counted. Example: 6
                ' × 15 × 300 / 365 ≈ 73.97. With no matching row, PVAC is zero.
                If drS2.Length > 0 Then
                    dia_vacaciones = drS2(0)("dias_vacaciones")
                    ImporteVacaciones = (dia_vacaciones / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PVAC").Total = ImporteVacaciones

            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

#End Region


End Class
