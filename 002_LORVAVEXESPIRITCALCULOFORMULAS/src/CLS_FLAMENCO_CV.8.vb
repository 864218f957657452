' Computes one worker's payroll concept totals for a period: day counts (vacation, paternity
' leave, worked, absence, rest, incapacity), employer provisions (social security, housing fund,
' year-end bonus, vacation, vacation premium, retirement), the perception and deduction sums, and
' the net payment. Every method reads and writes the Total (and sometimes Cap1) of named entries
' in the shared mCONCEPTOS collection, so results depend on call order: DVIG reads DIAS and DPXP,
' DAUS and DINCAP then subtract from DVIG, the provisions read DVIG, DIAS, DPEND and DAUS, and
' CHEQ reads PERC and DEDU. Captured values (Capturado, Cap1 to Cap3) take precedence over
' computed ones in most day concepts and in CHEQ. Source data comes from global tables and
' parameters (gdtAUSENTISMOSc, dbPORCIMSS, gdtREgPATRONALES, dbTIPOSINTEGRACION, gPARAMS02). Each
' method catches its own exceptions and shows them in a message box, keeping whatever totals were
' written before the failure.
Imports System.Data.SqlClient

Partial Public Class CLS_FLAMENCO_CV
    Implements FORMULAS.I_FORMULARIO


#Region "Conceptos"

    ''' <summary>
    ''' Sets the DIAS total. A captured nonzero Cap1 is used as is. A captured zero leaves Total
    ''' untouched. When nothing is captured, the worker's DiasVacaciones is used only if positive,
    ''' so not captured with DiasVacaciones 3 gives Total 3, while DiasVacaciones 0 keeps the
    ''' previous Total.
    ''' </summary>
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Dias As Integer = 0

        Try


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DIAS").Capturado Then
                            If Not .Item("DIAS").Cap1 = 0 Then
                                .Item("DIAS").Total = .Item("DIAS").Cap1
                            End If
                        Else
                            Dias = mTRABAJADOR.DiasVacaciones
                            If Dias > 0 Then
                                .Item("DIAS").Total = Dias
                            End If


                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DPXP to the paternity-leave days in the period. Unless captured, it counts the worker's
    ''' rows of type 'PP' in the absence table whose fha194 date falls in the chosen window, and
    ''' writes that count to both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vlDias As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            ' A captured value is copied even when Cap1 is zero, unlike DIAS,
                            ' which ignores a captured zero.
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim strsql As String
                            Dim rows() As DataRow
                            Dim fechaInicial As Date
                            Dim fechaFinal As Date

                            ' TipoCorteAusentismo "A" counts absences between the period's cut-off
                            ' dates; any other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fechaInicial = .FechaCorteInicial
                                fechaFinal = .FechaCorteFinal
                            Else
                                fechaInicial = .FechaInicial
                                fechaFinal = .FechaFinal
                            End If

                            ' A last movement inside the window moves its start forward. With a
                            ' window of 01 to 15 and FechaUltimoMov on 08, only absences dated 08
                            ' to 15 are counted.
                            If mTRABAJADOR.FechaUltimoMov >= fechaInicial And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                                fechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' A DataTable.Select filter, not SQL sent to a server; the dates are
                            ' embedded as dd/MM/yyyy text literals and the worker key is trimmed
                            ' before matching cve146.
                            strsql = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                        "and (fha194>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and " & _
                                        "fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            rows = gdtAUSENTISMOSc.Select(strsql)
                            ' Each matching row counts as one day, so two rows for the same date
                            ' add two days.
                            vlDias = rows.Length()
                            mCONCEPTOS.Item("DPXP").Cap1 = vlDias
                            mCONCEPTOS.Item("DPXP").Total = vlDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG, the days worked net of other day concepts, and reads DIAS and DPXP totals, so
    ''' those must already be computed. Priority: a nonzero or captured Cap1, then a fixed 15 when
    ''' concept "50" is captured, then worked days minus vacation and paternity days. A worker hired
    ''' inside the period instead gets worked days minus DiasAusentismo. The result is clamped at
    ''' zero.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Dias As Integer = 0

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Because of the Or, a nonzero Cap1 is used even when Capturado is false.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1

                        Else
                            ' Any capture on concept "50" sets 15 days, whatever DiasTrabajados
                            ' holds.
                            If .Item("50").Capturado Then
                                .Item("DVIG").Total = 15
                            ElseIf gPARAMS02.PagoConfianza Then
                                If (mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then
                                    If (mPERIODO.Dias >= 15) And (mTRABAJADOR.DiasTrabajados > 15) Then
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)
                                    Else
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)
                                    End If
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)
                                End If

                                ' For a hire dated within the period this replaces the value
                                ' above, so vacation and paternity days are not subtracted.
                                ' DiasTrabajados 10 and DiasAusentismo 2 give 8.
                                If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mTRABAJADOR.DiasAusentismo
                                End If
                            Else
                                ' Example: DiasTrabajados 15, DIAS 3 and DPXP 2 give DVIG 10.
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)

                                If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mTRABAJADOR.DiasAusentismo
                                End If
                            End If

                        End If

                        ' Only negatives produced above are clamped here; DAUS and DINCAP subtract
                        ' from DVIG afterwards, and only one DINCAP branch clamps again.
                        If .Item("DVIG").Total < 0 Then
                            .Item("DVIG").Total = 0
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ' Dias de Ausentismo
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If Not .Item("DAUS").Cap1 = 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + (mTRABAJADOR.DiasAusentismo)
                        ' No clamp follows, so DVIG can fall below zero here.
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = (mTRABAJADOR.DiasAusentismo)
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    'DIAS DESCANSO
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ' Dias de Incapacidad
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If Not .Item("DINCAP").Cap1 = 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    mCONCEPTOS.Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else

                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad()
                    ' Workers hired before the period keep their DVIG unchanged on this path.
                    If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then

                        mCONCEPTOS.Item("DVIG").Total -= mTRABAJADOR.DiasIncapacidad()
                        ' Any result of zero or less is set to 0, so DVIG 3 minus 5 incapacity
                        ' days ends at 0.
                        If mCONCEPTOS.Item("DVIG").Total <= 0.0 Then
                            .Item("DVIG").Total = 0.0
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)

        End Try
    End Function

#End Region
#Region "PROVISION"

    ''' <summary>
    ''' Computes the employer social-security provision PIMSP and also writes PROIV and PROCV. The
    ''' base daily wage is the UMA daily value when this concept's AplicaUma is "SI", otherwise
    ''' SalarioMinimoDf. Rates come from the most recent dbPORCIMSS row and the worker's risk rate
    ''' from the employer-registration table. The parts are wage times a day base times a
    ''' percentage, summed at the end.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO

                ' IIf evaluates both parameter values before choosing, so both must be readable.
                Dim salario_diario As Double = IIf(mCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, _
                                gPARAMS02.SalarioMinimoDf)
                ' Thresholds compared with SueldoIntegrado below: with a base wage of 100 they are
                ' 2500 and 300.
                Dim cuerpo_provision_patronal = salario_diario * 25 '  '(400% smzd = Smzd X 25 Dias X 3)
                Dim cuota_provision_patronal = salario_diario * 3

                'obtener porcentajes 
                Dim tabla As String
                Dim row As DataRow()
                Dim porc_imss = 0.0, porc_imss_guarderias = 0.0, porc_imss_ivst = 0.0, porc_imss_riesgo = 0.0
                Dim porc_cesantia_vejez = 0.0, porc_infonavit = 0.0
                Dim porc_guarderia, porc_iv As Double
                Dim porc_riesgo_trabajo As Double
                Dim cuota_imss, cuota_cesantia_vejez, cuota_infonavit, cuota_iv, cuota_guarderia, cuota_riesgo, cuota_guard As Double
                Dim ausentismos As Integer
                Dim Incapacidad As Integer
                Dim retiro, apinf As Double
                ' Now is turned into text inside the filter; sorting by FECHA DESC makes row(0)
                ' the newest rate row dated up to now.
                tabla = "FECHA<='" & Now & "'"
                row = dbPORCIMSS.Select(tabla, "FECHA DESC")
                ' With no matching row every rate stays 0, and all percentage-based parts below
                ' come out 0.
                If row.Length > 0 Then
                    Dim fila As DataRow
                    fila = row(0)

                    ' Columns map to variables by position in this block, not by matching names;
                    ' the formulas below use the variable names, so changing a column means
                    ' following the variable it fills.
                    porc_imss = fila.Item("cfp")
                    porc_imss_guarderias = fila.Item("cpp")
                    porc_imss_ivst = fila.Item("pdp")
                    porc_imss_riesgo = fila.Item("crpp")
                    porc_cesantia_vejez = fila.Item("ivp")
                    porc_infonavit = fila.Item("guard")
                    porc_iv = fila.Item("ivst") '(invalidez y vida)
                    ' Only these three columns default to 0 on DBNull; a null in the others fails
                    ' the conversion and the catch stops the calculation.
                    retiro = IIf(Not IsDBNull(fila.Item("retiro")), fila.Item("retiro"), 0)
                    porc_guarderia = IIf(Not IsDBNull(fila.Item("cvp")), fila.Item("cvp"), 0)
                    apinf = IIf(Not IsDBNull(fila.Item("APINF")), fila.Item("APINF"), 0)

                End If

                ' DAUS and DINCAP totals must already be computed; they shorten the day bases
                ' below.
                ausentismos = mCONCEPTOS.Item("DAUS").Total

                Incapacidad = mCONCEPTOS.Item("DINCAP").Total
                'obtener  riesgo
                tabla = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
                row = gdtREgPATRONALES.Select(tabla)
                If row.Length > 0 Then
                    Dim fila As DataRow
                    fila = row(0)

                    porc_riesgo_trabajo = fila.Item("RIESGO_TRABAJO")

                Else
                    porc_riesgo_trabajo = 0
                End If

                ' Two day bases are used: period days minus incapacity, and period days minus
                ' incapacity and absences. Dias 15, Incapacidad 1 and ausentismos 2 give 14 and
                ' 12.
                cuota_imss = salario_diario * (.Dias - Incapacidad) * (porc_imss / 100)
                ' Only the integrated wage above three base wages counts here. Wage 400 and base
                ' 100 give (400 − 300) × 14 days × rate / 100; a wage of 300 or less gives 0.
                If mTRABAJADOR.SueldoIntegrado > cuota_provision_patronal Then
                    cuota_guarderia = (mTRABAJADOR.SueldoIntegrado - cuota_provision_patronal) * (.Dias - Incapacidad) * (porc_imss_guarderias / 100)
                Else
                    cuota_guarderia = 0
                End If
                cuota_iv = (mTRABAJADOR.SueldoIntegrado * (.Dias - Incapacidad)) * (porc_imss_ivst / 100)
                cuota_cesantia_vejez = (mTRABAJADOR.SueldoIntegrado * (.Dias - Incapacidad)) * (porc_imss_riesgo / 100)
                cuota_riesgo = (mTRABAJADOR.SueldoIntegrado * (.Dias - (Incapacidad + ausentismos))) * (porc_riesgo_trabajo / 100)

                ' At or above 25 base wages, salario_diario times porc_iv replaces SueldoIntegrado
                ' as the wage factor; below it, the worker's integrated wage is used.
                If mTRABAJADOR.SueldoIntegrado >= cuerpo_provision_patronal Then
                    cuota_infonavit = (salario_diario * porc_iv) * (.Dias - (Incapacidad + ausentismos)) * (porc_cesantia_vejez / 100)
                Else
                    cuota_infonavit = (mTRABAJADOR.SueldoIntegrado * (.Dias - (Incapacidad + ausentismos))) * (porc_cesantia_vejez / 100)
                End If
                cuota_guard = (mTRABAJADOR.SueldoIntegrado * (.Dias - (Incapacidad + ausentismos))) * (porc_infonavit / 100)
                Dim aportc_vejez As Double
                Dim aportc_cesantia As Double
                If mTRABAJADOR.SueldoIntegrado >= cuerpo_provision_patronal Then
                    aportc_vejez = (salario_diario * porc_iv) * (.Dias - (Incapacidad + ausentismos)) * (porc_guarderia / 100)
                    ' This part takes its days from the DVIG, DIAS and DPEND totals rather than
                    ' the period's day count.
                    aportc_cesantia = (salario_diario * porc_iv) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPEND").Total) * (apinf / 100)

                Else
                    aportc_vejez = (mTRABAJADOR.SueldoIntegrado) * (.Dias - (Incapacidad + ausentismos)) * (porc_guarderia / 100)
                    aportc_cesantia = (mTRABAJADOR.SueldoIntegrado) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPEND").Total) * (apinf / 100)

                End If

                ' PROIV and PROCV keep two of the components separately; PIMSP is the sum of eight
                ' parts, including both of them.
                mCONCEPTOS.Item("PROIV").Total = cuota_infonavit
                mCONCEPTOS.Item("PROCV").Total = aportc_vejez

                mCONCEPTOS.Item("PIMSP").Total = (cuota_imss + cuota_guarderia + cuota_iv + cuota_cesantia_vejez + cuota_riesgo + _
                cuota_infonavit + cuota_guard + aportc_vejez)

            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PINFP is 5% of the integrated wage over period days minus DAUS. Wage 400, 15 days and 2
    ''' absence days give 400 × 13 × 0.05 = 260.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim ausentismos As Integer
                    ausentismos = mCONCEPTOS.Item("DAUS").Total
                    .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - ausentismos)) * 0.05

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    'calculo
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim antiguedad As Integer
                    Dim sql As String
                    Dim row As DataRow()
                    Dim factor_dias_aguinaldo As Integer
                    Dim provision_aguinaldo As Double
                    Dim salario_diario As Double
                    salario_diario = mTRABAJADOR.SueldoDiario
                    ' DateDiff by year counts calendar-year boundaries, not completed years: hired
                    ' 31/12 and a period ending 02/01 of the next year give 1 + 1 = 2.
                    antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal()) + 1
                    sql = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'"
                    row = dbTIPOSINTEGRACION.Select(sql)
                    If row.Length > 0 Then
                        Dim fila As DataRow
                        fila = row(0)
                        factor_dias_aguinaldo = fila("dias_aguinaldo")
                        ' Example: 15 aguinaldo days, 15 counted days and wage 300 give 15/365 ×
                        ' 15 × 300 ≈ 184.93; the / operator keeps the fraction even though the
                        ' factor is Integer.
                        provision_aguinaldo = ((factor_dias_aguinaldo / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * salario_diario)
                    End If
                    .Item("PROAG").Total = provision_aguinaldo 'CALCULO
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same lookup and formula as PROAG, stored in AGUI instead.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim antiguedad As Integer
                    Dim sql As String
                    Dim row As DataRow()
                    Dim factor_dias_aguinaldo As Integer
                    Dim provision_aguinaldo As Double
                    Dim salario_diario As Double
                    salario_diario = mTRABAJADOR.SueldoDiario
                    antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal()) + 1
                    sql = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'"
                    row = dbTIPOSINTEGRACION.Select(sql)
                    If row.Length > 0 Then
                        Dim fila As DataRow
                        fila = row(0)
                        factor_dias_aguinaldo = fila("dias_aguinaldo")
                        provision_aguinaldo = ((factor_dias_aguinaldo / 365) * (mCONCEPTOS.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * salario_diario)
                    End If
                    .Item("AGUI").Total = provision_aguinaldo 'CALCULO
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation provision: dias_vacaciones/365 of the daily wage for each DVIG, DIAS and DPEND day.
    ''' 12 vacation days, 15 counted days and wage 300 give 54000/365 ≈ 147.95; with no table row it
    ''' is 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim antiguedad As Integer
                    Dim sql As String
                    Dim row As DataRow()
                    Dim Dias As Integer
                    Dim provision_vac As Double
                    Dim salario_diario As Double
                    salario_diario = mTRABAJADOR.SueldoDiario
                    antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal()) + 1
                    sql = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'"
                    row = dbTIPOSINTEGRACION.Select(sql)
                    If row.Length > 0 Then
                        Dim fila As DataRow
                        fila = row(0)
                        Dias = fila("dias_vacaciones")
                        provision_vac = ((Dias / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * salario_diario)
                    End If
                    .Item("PVAC").Total = provision_vac 'CALCULO
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Vacation-premium provision: the PVAC formula times porcentaje_prima/100. With the PVAC
    ''' example and a 25% premium it gives about 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim antiguedad As Integer
                    Dim sql As String
                    Dim row As DataRow()
                    Dim dias As Integer
                    Dim porc_prima As Double
                    Dim provision_prima_vac As Double
                    Dim salario_diario As Double
                    salario_diario = mTRABAJADOR.SueldoDiario
                    antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal()) + 1
                    sql = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'"
                    row = dbTIPOSINTEGRACION.Select(sql)
                    If row.Length > 0 Then
                        Dim fila As DataRow
                        fila = row(0)
                        dias = fila("dias_vacaciones")
                        porc_prima = fila("porcentaje_prima")

                        provision_prima_vac = ((dias / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * salario_diario * (porc_prima / 100))
                    End If
                    .Item("PROPV").Total = provision_prima_vac 'CALCULO

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' SAR is 2% of the integrated wage over period days minus DAUS. Wage 400, 15 days and 2
    ''' absences give 400 × 13 × 0.02 = 104.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ausentismos As Integer
                    ausentismos = mCONCEPTOS.Item("DAUS").Total

                    Dim provision_SAR As Double
                    provision_SAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - ausentismos) * 0.02
                    .Item("SAR").Total = provision_SAR
                End With


            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals perceptions after every perception concept has its Total. PERC and NOGR are zeroed
    ''' first because they are accumulated with +=, and a rerun would otherwise add onto the old
    ''' sums. A "P" concept flagged Totaliza adds to PERC, and a "P" concept of class AJUSTE adds to
    ''' NOGR, so one concept can add to both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_CONCEPTO
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            For Each mCON In mCONCEPTOS
                If (mCON.TipoConcepto.Trim = "P") And (mCON.Totaliza) Then
                    mCONCEPTOS.Item("PERC").Total += mCON.Total
                End If

                If (mCON.TipoConcepto.Trim = "P") And (mCON.ClaseCon.Trim = "AJUSTE") Then
                    mCONCEPTOS.Item("NOGR").Total += mCON.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region " DEDUCCIONES"

    ''' <summary>
    ''' Zeroes DEDU and then adds every "D" concept flagged Totaliza; it must run after the
    ''' deductions are computed.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0

            For Each mCON In mCONCEPTOS
                If (mCON.TipoConcepto.Trim = "D") And (mCON.Totaliza) Then
                    mCONCEPTOS.Item("DEDU").Total += mCON.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "OTROS"

    ''' <summary>
    ''' Sets the net payment and needs PERC and DEDU first. A captured CHEQ takes the first nonzero
    ''' of Cap1, Cap2 and Cap3, else zero. Otherwise only TARJETA or CHEQUE payment types get PERC −
    ''' DEDU; other types leave CHEQ as it was. In PTU periods a database lookup decides whether the
    ''' net goes to TOTA or CHEQ.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dt1 As New DataTable


        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("CHEQ").Capturado Then
                        If Not mCONCEPTOS.Item("CHEQ").Cap1 = 0 Then
                            mCONCEPTOS.Item("CHEQ").Total = mCONCEPTOS.Item("CHEQ").Cap1
                        Else
                            If Not mCONCEPTOS.Item("CHEQ").Cap2 = 0 Then
                                mCONCEPTOS.Item("CHEQ").Total = mCONCEPTOS.Item("CHEQ").Cap2
                            Else
                                If Not mCONCEPTOS.Item("CHEQ").Cap3 = 0 Then
                                    mCONCEPTOS.Item("CHEQ").Total = mCONCEPTOS.Item("CHEQ").Cap3
                                Else
                                    If mCONCEPTOS.Item("CHEQ").Cap1 = 0 Then
                                        mCONCEPTOS.Item("CHEQ").Total = mCONCEPTOS.Item("CHEQ").Cap1
                                    End If
                                End If
                            End If
                        End If

                    Else
                        '' se toma en cuenta el pago por tarjeta electronica
                        ''Se pone la opcion de cheque, para cambiarlo a efectivo
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
                            UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then 'TARJETA LIBERTAD

                            If mPERIODO.IsPtu Then
                                Dim str As String
                                ' The worker key is passed as the @clave parameter, so it is not
                                ' concatenated into the SQL text.
                                str = "SELECT RTRIM(T.cve343) " & _
                                    "FROM dbENC77 T " & _
                                    "WHERE(T.cve107 = @clave) and (T.cve343 = 'NO')"

                                Dim cnPTU As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)

                                cnPTU.Open()

                                Dim cmPTU As New SqlClient.SqlCommand()

                                cmPTU.Connection = cnPTU
                                cmPTU.CommandTimeout = 180
                                cmPTU.CommandType = CommandType.Text
                                cmPTU.CommandText = str
                                cmPTU.Parameters.AddWithValue("@clave", mTRABAJADOR.Clave.Trim)

                                Dim daPTU As New SqlDataAdapter(cmPTU)

                                daPTU.Fill(dt1)

                                ' Exactly one matching row sends the net to TOTA and leaves CHEQ
                                ' unchanged; zero or several rows send it to CHEQ.
                                If dt1.Rows.Count = 1 Then
                                    mCONCEPTOS.Item("TOTA").Total = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                                Else
                                    mCONCEPTOS.Item("CHEQ").Total = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                                End If

                                cnPTU.Close()
                                cmPTU.Dispose()
                                dt1.Dispose()
                                daPTU.Dispose()
                                cnPTU.Dispose()

                            Else
                                mCONCEPTOS.Item("CHEQ").Total = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total

                            End If

                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
#End Region


End Class
