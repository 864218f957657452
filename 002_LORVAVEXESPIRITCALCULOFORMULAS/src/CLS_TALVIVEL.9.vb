' Computes one worker's payroll figures for one period: employer provisions (IMSS, INFONAVIT,
' aguinaldo, vacations, vacation premium, SAR), perception and deduction sums, net-pay routing,
' exempt and taxed subtotals, and payroll-tax bases. Every method takes the same worker, period
' and concept collection. Each reads inputs from keyed concepts such as "DAUS", "DINCAP", "DNOM"
' and "DPEND", and writes results into the Total of other keyed concepts. The net-pay methods read
' "PERC" and "DEDU", so the summing methods must run before them. Each method catches any
' exception, shows it in a MessageBox and returns Nothing, leaving any writes made before the
' failure in place.
Imports LORVAVEX.ESPIRIT.CALCULO.METODOS
Imports System.Windows.Forms

Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

#Region " PROVISION "

    ''' <summary>
    ''' Builds the IMSS provision from components, each a daily base times a day count times a
    ''' percentage divided by 100. Sickness and retirement parts subtract only incapacity days,
    ''' while risk, disability, daycare and employer-quota parts subtract incapacity and absences.
    ''' For example, with SalarioMinimoDf 100, Dias 15, Incapacidad 2 and cfp 20, IMSS_ENFERMEDAD is
    ''' 100 * 13 * 0.20 = 260. Writes PROIV, PROCV and PIMSP.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim Concepto_mod As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
            ' Twenty-five times the daily minimum is the ceiling above which disability and
            ' employer quota switch to a minimum-wage base, while three times is the threshold
            ' over which the excess salary pays the extra sickness rate.
            Dim SalarioMinimoDfx25 As Double = SalarioMinimoDf * 25
            Dim SalarioMinimoDfx3 As Double = SalarioMinimoDf * 3
            'ENFERMEDAD
            Dim aportacion_sobre_trabajador As Double
            Dim aportacion_sobre_sueldo As Double
            Dim aportacion_sobre_sueldo_fijo As Double
            'INVALIDEZ
            Dim aportacion_sobre_sdf As Double
            Dim factor_invalidez As Double
            'RETIRO
            Dim retiro As Double
            Dim retiro_fijo As Double
            'GUARDERIAS
            Dim guarderias_prestaciones As Double
            Dim aportacion_patronal As Double
            Dim gastos_medicos_cuota_social As Double
            Dim RDr As System.Data.DataRow()
            ' The rates come from the latest dbPORCIMSS row dated on or before the period's start.
            ' If no row exists, every rate stays 0, so every IMSS amount below is
            ' 0.
            RDr = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If RDr.Length > 0 Then
                Dim Drx As DataRow
                Drx = RDr(0)
                ' These columns are read with no DBNull check, so a null in any of them fails the
                ' conversion to Double and jumps to the catch before any concept is written.
                aportacion_sobre_trabajador = Drx("cfp")
                aportacion_sobre_sueldo = Drx("cpp")
                aportacion_sobre_sueldo_fijo = Drx("pdp")
                retiro = Drx("crpp")
                aportacion_sobre_sdf = Drx("ivp")
                guarderias_prestaciones = Drx("guard")
                factor_invalidez = Drx("ivst")
                ' IIf evaluates both branches, but reading a DBNull field is harmless here; only
                ' the chosen value is converted, giving 0 for a null column.
                retiro_fijo = IIf(IsDBNull(Drx("retiro")) = False, Drx("retiro"), 0)
                aportacion_patronal = IIf(IsDBNull(Drx("cvp")) = False, Drx("cvp"), 0)
                gastos_medicos_cuota_social = IIf(IsDBNull(Drx("APINF")) = False, Drx("APINF"), 0)
            End If
            'FALTAS
            Dim Faltas As Integer = Concepto_mod("DAUS").Total
            Dim Incapacidad As Integer = Concepto_mod("DINCAP").Total

            Dim CUOTA_RIESGO As Double
            ' The work-risk percentage comes from the first employer-registration row for this
            ' worker's Clave; with no row, the risk component is 0.
            RDr = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If RDr.Length > 0 Then
                Dim Drx As DataRow = RDr(0)
                CUOTA_RIESGO = Drx("RIESGO_TRABAJO")
            Else
                CUOTA_RIESGO = 0
            End If

            Dim IMSS_ENFERMEDAD As Double = SalarioMinimoDf * (periodo.Dias - Incapacidad) * (aportacion_sobre_trabajador / 100)
            Dim IMSS_ENFERMEDAD_SD As Double
            ' Only the part of SueldoIntegrado above three minimum wages pays this rate. With
            ' SalarioMinimoDf 100, SueldoIntegrado 450, 15 days and cpp 1.1, it is (450 - 300) *
            ' 15 * 0.011 = 24.75. At exactly 300 the result is 0.
            If mTRABAJADOR.SueldoIntegrado > SalarioMinimoDfx3 Then
                IMSS_ENFERMEDAD_SD = (mTRABAJADOR.SueldoIntegrado - SalarioMinimoDfx3) * (periodo.Dias - Incapacidad) * (aportacion_sobre_sueldo / 100)
            Else
                IMSS_ENFERMEDAD_SD = 0
            End If

            Dim IMSS_RETIRO As Double = mTRABAJADOR.SueldoIntegrado * (periodo.Dias - Incapacidad) * (aportacion_sobre_sueldo_fijo / 100)
            Dim IMSS_RETIRO_PATRONAL As Double = mTRABAJADOR.SueldoIntegrado * (periodo.Dias - Incapacidad) * (retiro / 100)

            Dim IMSS_RIESGO As Double = mTRABAJADOR.SueldoIntegrado * (periodo.Dias - (Incapacidad + Faltas)) * (CUOTA_RIESGO / 100)

            Dim IMSS_INVALIDEZ As Double
            ' At or above the 25-minimum-wage ceiling, the base is SalarioMinimoDf times
            ' factor_invalidez rather than the worker's own SueldoIntegrado. This test uses >=
            ' while the sickness test above uses >.
            If mTRABAJADOR.SueldoIntegrado >= SalarioMinimoDfx25 Then
                IMSS_INVALIDEZ = SalarioMinimoDf * factor_invalidez * (periodo.Dias - (Incapacidad + Faltas)) * (aportacion_sobre_sdf / 100)
            Else
                IMSS_INVALIDEZ = mTRABAJADOR.SueldoIntegrado * (periodo.Dias - (Incapacidad + Faltas)) * (aportacion_sobre_sdf / 100)
            End If

            Dim IMSS_GUARDERIAS As Double = mTRABAJADOR.SueldoIntegrado * (periodo.Dias - (Incapacidad + Faltas)) * (guarderias_prestaciones / 100)
            Dim IMSS_CUOTA_PATRONAL As Double
            Dim IMSS_CUOTA_S_NOMINA As Double
            If mTRABAJADOR.SueldoIntegrado >= SalarioMinimoDfx25 Then
                IMSS_CUOTA_PATRONAL = SalarioMinimoDf * factor_invalidez * (periodo.Dias - (Incapacidad + Faltas)) * (aportacion_patronal / 100)
                ' This quota counts days from DNOM plus DPEND, not from the period's day count,
                ' and uses the same ceiling rule as the employer quota.
                IMSS_CUOTA_S_NOMINA = SalarioMinimoDf * factor_invalidez * (Concepto_mod("DNOM").Total + Concepto_mod("DPEND").Total) * (gastos_medicos_cuota_social / 100)
            Else
                IMSS_CUOTA_PATRONAL = mTRABAJADOR.SueldoIntegrado * (periodo.Dias - (Incapacidad + Faltas)) * (aportacion_patronal / 100)
                IMSS_CUOTA_S_NOMINA = mTRABAJADOR.SueldoIntegrado * (Concepto_mod("DNOM").Total + Concepto_mod("DPEND").Total) * (gastos_medicos_cuota_social / 100)
            End If

            ' These two components are stored on their own and are also included in the PIMSP
            ' total below.
            Concepto_mod("PROIV").Total = IMSS_INVALIDEZ
            Concepto_mod("PROCV").Total = IMSS_CUOTA_PATRONAL

            Concepto_mod("PIMSP").Total = IMSS_ENFERMEDAD + IMSS_ENFERMEDAD_SD + IMSS_RETIRO + IMSS_RETIRO_PATRONAL + _
                                           IMSS_RIESGO + IMSS_INVALIDEZ + IMSS_GUARDERIAS + IMSS_CUOTA_PATRONAL
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT is 5% of SueldoIntegrado per day worked, subtracting absences but not incapacity.
    ''' With 400 a day, 15 days and 1 absence, this is 400 * 14 * 0.05 = 280.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Concepto_mod As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Faltas As Integer = Concepto_mod("DAUS").Total
            Concepto_mod("PINFP").Total = trabajador.SueldoIntegrado * (mPERIODO.Dias - Faltas) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The aguinaldo provision prorates the yearly aguinaldo days over the days paid (DNOM + DPEND)
    ''' at SueldoDiario. With 15 days, 15 days paid and 300 a day, 15 / 365 * 15 * 300 = 184.93.
    ''' With no matching table row, PROAG is set to 0.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto_mod As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' AniosCumplidos counts full years worked. The +1 then makes the first year 1. A
            ' December hire with a period ending the next January gets Antiguedad 1.
            Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dias_aguinaldo As Integer = 0
            Dim PROV_AGUI As Double = 0
            Dim RDr As System.Data.DataRow()
            ' The row must match both the trimmed worker type and the seniority year. A seniority
            ' beyond the table's last year finds no row and yields 0.
            RDr = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If RDr.Length > 0 Then
                dias_aguinaldo = RDr(0)("dias_aguinaldo")
                PROV_AGUI = dias_aguinaldo / 365 * (Concepto_mod("DNOM").Total + Concepto_mod("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            Concepto_mod("PROAG").Total = PROV_AGUI
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same calculation as the PROAG method but stores it in AGUI, so a change to the
    ''' aguinaldo formula must be made in both.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto_mod As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dias_aguinaldo As Integer = 0
            Dim PROV_AGUI As Double = 0
            Dim RDr As System.Data.DataRow()
            RDr = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If RDr.Length > 0 Then
                dias_aguinaldo = RDr(0)("dias_aguinaldo")
                PROV_AGUI = dias_aguinaldo / 365 * (Concepto_mod("DNOM").Total + Concepto_mod("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            Concepto_mod("AGUI").Total = PROV_AGUI
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The vacation provision uses the same seniority lookup and prorating as aguinaldo but reads
    ''' dias_vacaciones. With no matching row, PVAC is set to 0.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto_mod As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dias_vacaciones As Integer = 0
            Dim PROV_VACA As Double = 0
            Dim RDr As System.Data.DataRow()
            RDr = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If RDr.Length > 0 Then
                dias_vacaciones = RDr(0)("dias_vacaciones")
                PROV_VACA = dias_vacaciones / 365 * (Concepto_mod("DNOM").Total + Concepto_mod("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            Concepto_mod("PVAC").Total = PROV_VACA
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The vacation-premium provision is the vacation provision times porcentaje_prima / 100. With
    ''' 6 vacation days, 15 days paid, 300 a day and 25%, 6 / 365 * 15 * 300 * 0.25 = 18.49.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto_mod As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dias_vacaciones As Integer = 0
            Dim PROV_PRIM_VACA As Double = 0
            Dim RDr As System.Data.DataRow()
            RDr = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If RDr.Length > 0 Then
                dias_vacaciones = RDr(0)("dias_vacaciones")
                Dim porcentaje_prima As Double = RDr(0)("porcentaje_prima")
                PROV_PRIM_VACA = dias_vacaciones / 365 * (Concepto_mod("DNOM").Total + Concepto_mod("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
            End If
            Concepto_mod("PROPV").Total = PROV_PRIM_VACA
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR is 2% of SueldoIntegrado per day worked, subtracting absences only. With 400 a day, 15
    ''' days and no absences, that is 120.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto_mod As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Faltas As Integer = Concepto_mod("DAUS").Total
            Dim SAR As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - Faltas) * 0.02
            Concepto_mod("SAR").Total = SAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#End Region


    ''' <summary>
    ''' PERC is reset to 0 before summing, so running this twice does not double it. Only concepts
    ''' typed "P" with Totaliza set are added.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0
            Dim Cncp As CLS_CONCEPTO
            For Each Cncp In mCONCEPTOS
                ' VB's And does not short-circuit, so both conditions are evaluated for every
                ' concept.
                If Cncp.TipoConcepto.Trim = "P" And Cncp.Totaliza Then mCONCEPTOS("PERC").Total += Cncp.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the perception sum for concepts typed "D", rebuilding DEDU from 0 on each run.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            Dim Cncp As CLS_CONCEPTO
            For Each Cncp In mCONCEPTOS
                If Cncp.TipoConcepto.Trim = "D" And Cncp.Totaliza Then mCONCEPTOS("DEDU").Total += Cncp.Total
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, sent to CHEQ for card or cheque and to TOTA for cash, with the
    ''' other set to 0. For example, 5000 - 1200 puts 3800 in one of them. Pay types are compared
    ''' trimmed and upper-cased. Any other pay type leaves both untouched.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto_mod As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim RESTA As Double = Concepto_mod("PERC").Total - Concepto_mod("DEDU").Total
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Concepto_mod("CHEQ").Total = RESTA
                Concepto_mod("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Concepto_mod("TOTA").Total = RESTA
                Concepto_mod("CHEQ").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This net-pay variant also records an overdraft whenever DEDU is non-zero, before routing net
    ''' pay the same way as the method above.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto_mod As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO

            Dim RESTA As Double = Concepto_mod("PERC").Total - Concepto_mod("DEDU").Total
            If Concepto_mod("DEDU").Total <> 0 Then
                ' CreaSobreGiro is called with RESTA whatever its sign, so a positive balance is
                ' passed to it as well.
                Dim secuencia As Integer = CLS_CONCEPTO.CreaSobreGiro(trabajador.Clave.Trim, Periodo.SecuenciaActual, RESTA, Periodo.Clave.Trim)
                ' SGIRO holds the shortfall as a positive number. PERC 1000 and DEDU 1300 give
                ' RESTA -300 and SGIRO 300, while CHEQ or TOTA still receives -300. When DEDU is
                ' 0, SGIRO is not touched.
                If RESTA < 0 Then
                    Dim SOBRE_GIRO As Double = RESTA * -1
                    Concepto_mod("SGIRO").Total = SOBRE_GIRO
                Else
                    Concepto_mod("SGIRO").Total = 0
                End If
            End If

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Concepto_mod("CHEQ").Total = RESTA
                Concepto_mod("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Concepto_mod("TOTA").Total = RESTA
                Concepto_mod("CHEQ").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque pay, CHEQ1 is PERC minus the totals of concepts "51", "59", "65" and
    ''' "REDO" rather than all deductions. For cash, CHEQ1 keeps whatever value it had.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim Concepto_mod As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Concepto_mod("CHEQ1").Total = Concepto_mod("PERC").Total - (Concepto_mod("51").Total + Concepto_mod("59").Total + Concepto_mod("65").Total + Concepto_mod("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets TOTA only for cash pay and does not clear CHEQ, unlike the combined net-pay methods.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim Concepto_mod As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Concepto_mod("TOTA").Total = Concepto_mod("PERC").Total - Concepto_mod("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' EXEN is the sum of Exento across every concept in the collection, with no type or Totaliza
    ''' filter. It is recomputed from 0 on each call.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TotalExento As Double = 0
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                TotalExento += concepto.Exento
            Next
            mCONCEPTOS("EXEN").Total = TotalExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits taxed amounts by each concept's Reglamento into three totals: 80 goes to PGR1, 86 to
    ''' PGR2 and 79 to PGR3. Concepts with any other value are left out of all three.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TotalPgr1 As Double = 0
            Dim TotalPgr2 As Double = 0
            Dim TotalPgr3 As Double = 0

            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                Select Case concepto.Reglamento
                    Case 80
                        TotalPgr1 += concepto.Gravado
                    Case 86
                        TotalPgr2 += concepto.Gravado
                    Case 79
                        TotalPgr3 += concepto.Gravado
                End Select
            Next

            mCONCEPTOS("PGR1").Total = TotalPgr1
            mCONCEPTOS("PGR2").Total = TotalPgr2
            mCONCEPTOS("PGR3").Total = TotalPgr3


        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The three totals are reset first, so each call rebuilds them from the current concept totals
    ''' rather than adding to earlier runs.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each Cncp As CLS_CONCEPTO In mCONCEPTOS
                ' Conceptos2pSn is searched for the key between commas. This stops a key from
                ' matching just part of a longer one, so "PER" does not match "PERC,".
                Dim CncpClave As String = Cncp.Clave.Trim & ","
                ' Spaces are removed from the parameter list so "SUEL, HEXT" matches like
                ' "SUEL,HEXT". InStr returns a position, and any non-zero position counts as a
                ' match.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & CncpClave) And (Cncp.TipoConcepto.Trim = "P") And (Cncp.Total <> 0) And Cncp.Totaliza Then
                    ' B2%N keeps the base while 2%SN is the base times the configured rate. With
                    ' that rate at 0.02 and two listed concepts of 4000 and 1000, B2%N is 5000 and
                    ' 2%SN is 100.
                    mCONCEPTOS("2%SN").Total += Cncp.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += Cncp.Total
                End If
                ' This check has no type, Totaliza or zero filter, so any concept whose key
                ' appears between commas in ConceptosIETU is added.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & Cncp.Clave.Trim & ",") Then mCONCEPTOS("BIETU").Total += Cncp.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

End Class
