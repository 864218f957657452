' Payroll formula routines that take a worker, a pay period and the period's concept collection,
' and write each result into the Total of one or more concepts looked up by code instead of
' returning it. Day counts (DPE, DDESC, DINCAP) come from the worker's absence table, worker
' fields or captured values. Provisions for IMSS, INFONAVIT, SAR, aguinaldo, vacations and
' vacation premium combine those day totals with the worker's daily or integrated salary and with
' rates from the shared MOD_TABLAS tables and gPARAMS02. Totals flow forward: PIMSP reads DAUS,
' DINCAP, DNOM and DPEND, PERC and DEDU sum the other concepts, and the CHEQ routines split PERC
' minus DEDU by payment type, so callers must run them in that order. Every routine catches its
' own exceptions and shows them in a message box, keeping whatever totals were written before the
' failure.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO


    ''' <summary>
    '''Dias de permiso especial
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim DPermilEspecial As Integer
            Dim CTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CPERIODO As CLS_PERIODO = mPERIODO
            Dim tbl As DataTable = CTRABAJADOR.GetAusentismos
            Dim QUERY_ As String
            Dim ROWS() As DataRow
            If Not tbl Is Nothing Then
                ' The # date literals are written month/day/year, the order DataTable expressions
                ' expect. Both ends of the period are inclusive, and only absence rows of type PE
                ' are counted.
                QUERY_ = "(fecha_ausentismo>=#" & Format(CPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(CPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " &
                   "(tipo_ausentismo IN ('PE'))"
                ROWS = tbl.Select(QUERY_)
                ' Each matching row counts as one day, so three PE rows inside a 1 to 15 period
                ' give DPE 3. When the worker has no absence table the count stays 0 and DPE is
                ' written as 0.
                DPermilEspecial = ROWS.Length
            End If
            CCONCEPTOS("DPE").Total = DPermilEspecial
        Catch EX As Exception
            ' The exception is shown and swallowed. The function has no Return, so it yields
            ' Nothing, and its only effect is the concept total.
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    '''VARIABLE PARA ELABORACION CRYSTAL REPORT
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim DDescanso As Integer
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Copies the worker's rest days as they are; no period data is used.
            DDescanso = mTRABAJADOR.DiasDescanso
            CCONCEPTOS("DDESC").Total = DDescanso
        Catch EX As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    '''VARIABLE PARA ELABORACION CRYSTAL REPORT
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured value overrides the worker's figure when Cap1 is nonzero or the concept
            ' is flagged Capturado, so a capture of 0 with Capturado set forces 0 days. Otherwise
            ' the worker's DiasIncapacidad is used. PIMSP reads this total, so this routine must
            ' run before it.
            If CCONCEPTOS("DINCAP").Cap1 <> 0 Or CCONCEPTOS("DINCAP").Capturado = True Then
                CCONCEPTOS("DINCAP").Total = CCONCEPTOS("DINCAP").Cap1
            Else
                CCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch EX As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employer social-security provision. It picks the daily base (UMA when the PIMSP concept's
    ''' AplicaUma is "SI", otherwise the minimum wage from gPARAMS02), loads the newest rate row and
    ''' the worker's risk rate, then adds the branch amounts into PIMSP. IIf evaluates both of its
    ''' choices before picking one.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CPERIODO As CLS_PERIODO = mPERIODO
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ROWS_PI As DataRow()
            Dim ROW_PI As DataRow
            Dim UMA_Diario, SALARIO_MINIMO, MAXIMO_TRES As Double
            Dim cfp As Double
            Dim cpp As Double
            Dim Retiro As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim rt As Double
            Dim Ivp As Double
            Dim Ivst As Double
            Dim guard As Double
            Dim PRESTACIONES_EN_DINERO, GASTOS_MEDICOS_PENSIONADOS As Double

            'Determina UMA o Salario minimo del trabajdor    
            UMA_Diario = IIf(CCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'CALCULA EL TOPE DE VEINTICINCO VECES EL SALARIO
            SALARIO_MINIMO = UMA_Diario * 25
            'CALCULA EL MAXIMO TRES VECES EL TOPE MINIMO
            MAXIMO_TRES = UMA_Diario * 3


            'BUSCA EL PORCENTAJE DE LO PATRONAL DEL SEGURO SOCIAL

            Dim TotalDiasMes As Integer = DateTime.DaysInMonth(
                                           Year(CPERIODO.FechaInicial), Month(CPERIODO.FechaInicial))

            ' afectaFinMes stays 0 in this routine, so each day count below is the period's Dias
            ' less incidences; there is no month-end check here as in the other provisions.
            Dim afectaFinMes As Integer = 0

            ' Selects rate rows dated on or before now, newest first, so row 0 is the rate set in
            ' force. If no row qualifies, every rate stays 0 and the rate-driven amounts come out
            ' 0.
            ROWS_PI = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'",
                                                      "FECHA DESC")
            If ROWS_PI.Length > 0 Then
                ROW_PI = ROWS_PI(0)
                cfp = ROW_PI.Item("cfp")
                cpp = ROW_PI.Item("cpp")
                pdp = ROW_PI.Item("pdp")
                crpp = ROW_PI.Item("crpp")
                Ivp = ROW_PI.Item("ivp")
                guard = ROW_PI.Item("guard")
                Ivst = ROW_PI.Item("ivst")
                ' Only retiro, cvp and APINF are checked for DBNull, and they fall back to 0.
                Retiro = IIf(Not IsDBNull(ROW_PI.Item("retiro")), ROW_PI.Item("retiro"), 0)
                PRESTACIONES_EN_DINERO = IIf(Not IsDBNull(ROW_PI.Item("cvp")), ROW_PI.Item("cvp"), 0)
                GASTOS_MEDICOS_PENSIONADOS = IIf(Not IsDBNull(ROW_PI.Item("APINF")), ROW_PI.Item("APINF"), 0)
            End If

            ' Disability days are taken out of DAUS so they are not subtracted twice. For example,
            ' DAUS 3 and DINCAP 1 give DiasAusentes 2 and DiasIncidencia 1. With Dias 15, the cfp,
            ' cpp, pdp and crpp branches then use 14 days, and the rt, IV, nursery and
            ' money-benefit branches use 12.
            Dim DiasAusentes As Integer = CCONCEPTOS("DAUS").Total - CCONCEPTOS("DINCAP").Total
            Dim DiasIncidencia As Integer = CCONCEPTOS("DINCAP").Total

            ' COn1 to COn7 hold the branch amounts. COn1 is figured on the base, not the salary:
            ' base 100, 15 days, no incidences and cfp 20.4 give 100 * 15 * 0.204 = 306.
            Dim COn1 As Double
            Dim COn2, COn3, COn4, COn5, COn6, COn7 As Double
            'Determina Porcentaje de la Sdo Imss con SDI
            ROWS_PI = MOD_TABLAS.gdtREgPATRONALES.Select(
                       "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' The work-risk rate comes from the employer-registration row matched by worker key.
            ' With no row, rt is 0 and so COn5 is 0.
            If ROWS_PI.Length > 0 Then
                ROW_PI = ROWS_PI(0)
                rt = ROW_PI.Item("RIESGO_TRABAJO")
            Else
                rt = 0
            End If

            'cfp
            COn1 = UMA_Diario * (CPERIODO.Dias + afectaFinMes - DiasIncidencia) * (cfp / 100)
            'cpp
            If mTRABAJADOR.SueldoIntegrado > MAXIMO_TRES Then
                ' The surplus fee applies only to integrated salary above three times the base.
                ' Base 100 and SDI 400 over 15 days give (400 - 300) * 15 * cpp / 100. An SDI of
                ' exactly 300 takes the Else branch and gives 0.
                COn2 = (mTRABAJADOR.SueldoIntegrado - MAXIMO_TRES) * (CPERIODO.Dias + afectaFinMes - DiasIncidencia) * (cpp / 100)
            Else
                COn2 = 0.0
            End If

            'pdp
            COn3 = mTRABAJADOR.SueldoIntegrado * (CPERIODO.Dias + afectaFinMes - DiasIncidencia) * (pdp / 100)
            'crpp
            COn4 = mTRABAJADOR.SueldoIntegrado * (CPERIODO.Dias + afectaFinMes - DiasIncidencia) * (crpp / 100)
            'rt
            COn5 = mTRABAJADOR.SueldoIntegrado * (CPERIODO.Dias + afectaFinMes - (DiasIncidencia + DiasAusentes)) * (rt / 100)

            'Gastos fijos
            If mTRABAJADOR.SueldoIntegrado >= SALARIO_MINIMO Then
                ' At or above 25 times the base, the IV amount uses the base times the row's ivst
                ' value instead of the integrated salary, and its day count leaves out
                ' afectaFinMes.
                COn6 = UMA_Diario * Ivst * (CPERIODO.Dias - (DiasIncidencia + DiasAusentes)) * (Ivp / 100)
            Else
                ' Below that cutoff, the IV amount follows the integrated salary over the same
                ' absence-reduced days as rt and nursery.
                COn6 = mTRABAJADOR.SueldoIntegrado * (CPERIODO.Dias + afectaFinMes - (DiasIncidencia + DiasAusentes)) * (Ivp / 100)
            End If

            'Guarderias
            COn7 = mTRABAJADOR.SueldoIntegrado * (CPERIODO.Dias + afectaFinMes - (DiasIncidencia + DiasAusentes)) * (guard / 100)


            Dim VALORCONPRI As Double
            Dim VALORCONPRIII As Double

            ' The same 25-times cutoff as COn6 decides whether the money-benefit amount (cvp rate)
            ' is figured on the base times ivst or on the integrated salary. The pensioner medical
            ' amount counts DNOM plus DPEND days instead of absence-reduced period days.
            If mTRABAJADOR.SueldoIntegrado >= SALARIO_MINIMO Then

                'PrestaDinero
                VALORCONPRI = UMA_Diario * Ivst * (CPERIODO.Dias + afectaFinMes - (DiasIncidencia + DiasAusentes)) * (PRESTACIONES_EN_DINERO / 100)


                'Gastos Medicos Pensionados Invalidez y Vida
                VALORCONPRIII = UMA_Diario * Ivst * (CCONCEPTOS("DNOM").Total + CCONCEPTOS("DPEND").Total + afectaFinMes) * (GASTOS_MEDICOS_PENSIONADOS / 100)

            Else

                'PrestaDinero
                VALORCONPRI = mTRABAJADOR.SueldoIntegrado * (CPERIODO.Dias + afectaFinMes - (DiasIncidencia + DiasAusentes)) * (PRESTACIONES_EN_DINERO / 100)


                'Gastos Medicos Pensionados Invalidez y Vida
                VALORCONPRIII = mTRABAJADOR.SueldoIntegrado * (CCONCEPTOS("DNOM").Total + CCONCEPTOS("DPEND").Total + afectaFinMes) * (GASTOS_MEDICOS_PENSIONADOS / 100)


            End If

            ' PROIV and PROCV keep the IV and money-benefit amounts on their own. PIMSP is COn1
            ' through COn7 plus the money-benefit amount.
            CCONCEPTOS("PROIV").Total = COn6
            CCONCEPTOS("PROCV").Total = VALORCONPRI
            CCONCEPTOS("PIMSP").Total = COn1 + COn2 + COn3 + COn4 + COn5 + COn6 + COn7 + VALORCONPRI

        Catch EX As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROVISION INFONAVIT
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CPERIODO As CLS_PERIODO = mPERIODO
            Dim PintfDias As Double
            Dim DiasIncidencia As Integer
            Dim TotalDiasMes As Integer = DateTime.DaysInMonth(
                                           Year(CPERIODO.FechaInicial), Month(CPERIODO.FechaInicial))


            'SI ES FIN DE MES DE QUINCENA DE CONFIANZA Y SE SELECCIONO AFECTA FIN DE MES SUMAM UN DIA
            Dim afectaFinMes As Integer = 0

            ' One extra day is added only when all of these hold: the period starts in a 31-day
            ' month, its Categoria begins with "Q", it is flagged as month end, the worker type
            ' begins with "C", and gPARAMS02.PagoConfianza is on. And does not short-circuit, so
            ' every operand is evaluated.
            If TotalDiasMes = 31 And Mid(CPERIODO.Categoria, 1, 1) = "Q" And CPERIODO.IsMesFin _
        And Mid(CTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                afectaFinMes = 1
            End If

            ' All DAUS absence days are subtracted here, with no separate disability term.
            DiasIncidencia = CCONCEPTOS("DAUS").Total

            ' A fixed 5% of integrated salary per paid day: SDI 500, Dias 15, the extra day and
            ' DAUS 2 give 500 * 14 * 0.05 = 350.
            PintfDias = CTRABAJADOR.SueldoIntegrado * (CPERIODO.Dias + afectaFinMes - DiasIncidencia) * (0.05)
            CCONCEPTOS("PINFP").Total = PintfDias
        Catch EX As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & EX.Message)
        End Try
    End Function



    ''' <summary>
    ''' PROVISION DE AGUINALDO
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim rows As DataRow()
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dias_aguinaldo As Integer
            Dim antiguedad As Integer
            Dim valor_aguinaldo As Double
            ' Completed years of service plus one. Someone hired in December whose period ends
            ' the next January gets 0 + 1 = 1.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Looks up the seniority row for the worker type, comparing antiguedad as quoted text.
            ' With no matching row, valor_aguinaldo stays 0 and PROAG is written as 0, replacing
            ' any earlier total.
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rows.Length > 0 Then
                dias_aguinaldo = rows(0).Item("dias_aguinaldo")
                ' Bonus days are prorated over 365 by paid days (DNOM plus DPEND) at the daily,
                ' not integrated, salary. 15 days, DNOM 15, DPEND 0 and daily salary 300 give 15 /
                ' 365 * 15 * 300 = 184.93. The / operator divides as Double, so the integer days
                ' are not truncated.
                valor_aguinaldo = dias_aguinaldo / 365 * (CCONCEPTOS("DNOM").Total + CCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CCONCEPTOS("PROAG").Total = valor_aguinaldo
        Catch EX As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' AGUINALDO
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(
   ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CPERIODO As CLS_PERIODO = mPERIODO
            Dim rows As DataRow()
            Dim dias_aguinaldo As Integer
            Dim antiguedad As Integer
            Dim valor_aguinaldo As Double
            Dim TotalDiasMes As Integer = DateTime.DaysInMonth(
                                           Year(CPERIODO.FechaInicial), Month(CPERIODO.FechaInicial))


            'SI ES FIN DE MES DE QUINCENA DE CONFIANZA Y SE SELECCIONO AFECTA FIN DE MES SUMAM UN DIA
            Dim afectaFinMes As Integer = 0

            ' Same month-end extra-day rule as PINFP; unlike PROAG, this total adds that day to
            ' the paid days.
            If TotalDiasMes = 31 And Mid(CPERIODO.Categoria, 1, 1) = "Q" And CPERIODO.IsMesFin _
        And Mid(CTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                afectaFinMes = 1
            End If

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rows.Length > 0 Then
                dias_aguinaldo = rows(0).Item("dias_aguinaldo")
                ' With the extra day, the PROAG example becomes 15 / 365 * 16 * 300 = 197.26.
                valor_aguinaldo = dias_aguinaldo / 365 * (CCONCEPTOS("DNOM").Total + CCONCEPTOS("DPEND").Total + afectaFinMes) * mTRABAJADOR.SueldoDiario
            End If
            CCONCEPTOS("AGUI").Total = valor_aguinaldo
        Catch EX As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & EX.Message)
        End Try

    End Function



    ''' <summary>
    ''' PROVISION DE VACACIONES
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim rows As DataRow()
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CPERIODO As CLS_PERIODO = mPERIODO
            Dim dias_aguinaldo As Integer
            Dim antiguedad As Integer
            Dim valor_aguinaldo As Double

            Dim TotalDiasMes As Integer = DateTime.DaysInMonth(
                                           Year(CPERIODO.FechaInicial), Month(CPERIODO.FechaInicial))


            'SI ES FIN DE MES DE QUINCENA DE CONFIANZA Y SE SELECCIONO AFECTA FIN DE MES SUMAM UN DIA
            Dim afectaFinMes As Integer = 0

            If TotalDiasMes = 31 And Mid(CPERIODO.Categoria, 1, 1) = "Q" And CPERIODO.IsMesFin _
        And Mid(CTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                afectaFinMes = 1
            End If

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rows.Length > 0 Then
                ' Same lookup as PROAG but reading dias_vacaciones, so the aguinaldo-named
                ' variables hold vacation days and value here. 12 days, 15 paid days and daily
                ' salary 300 give 12 / 365 * 15 * 300 = 147.95, with one more paid day when
                ' afectaFinMes applies.
                dias_aguinaldo = rows(0).Item("dias_vacaciones")
                valor_aguinaldo = dias_aguinaldo / 365 * (CCONCEPTOS("DNOM").Total + CCONCEPTOS("DPEND").Total + afectaFinMes) * mTRABAJADOR.SueldoDiario
            End If
            CCONCEPTOS("PVAC").Total = valor_aguinaldo
        Catch EX As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROVISION DE PRIMA VACACIONAL
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim rows As DataRow()
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dias_aguinaldo As Integer
            Dim antiguedad As Integer
            Dim porcentaje_prima As Double
            Dim valor_aguinaldo As Double
            ' Shares the seniority lookup with PVAC but adds no month-end extra day.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rows.Length > 0 Then
                dias_aguinaldo = rows(0).Item("dias_vacaciones")
                porcentaje_prima = rows(0).Item("porcentaje_prima")
                ' The vacation provision is scaled by the row's premium percentage, so the PVAC
                ' example at porcentaje_prima 25 gives 147.95 * 0.25 = 36.99.
                valor_aguinaldo = dias_aguinaldo / 365 * (CCONCEPTOS("DNOM").Total + CCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
            End If
            CCONCEPTOS("PROPV").Total = valor_aguinaldo
        Catch EX As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' PROVISION DE SAR
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CPERIODO As CLS_PERIODO = mPERIODO
            Dim sarDias As Double
            Dim DiasIncidencia As Integer

            Dim TotalDiasMes As Integer = DateTime.DaysInMonth(
                                           Year(CPERIODO.FechaInicial), Month(CPERIODO.FechaInicial))


            'SI ES FIN DE MES DE QUINCENA DE CONFIANZA Y SE SELECCIONO AFECTA FIN DE MES SUMAM UN DIA
            Dim afectaFinMes As Integer = 0

            If TotalDiasMes = 31 And Mid(CPERIODO.Categoria, 1, 1) = "Q" And CPERIODO.IsMesFin _
        And Mid(CTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                afectaFinMes = 1
            End If

            DiasIncidencia = CCONCEPTOS("DAUS").Total
            ' A fixed 2% of integrated salary over period days plus the month-end day, less DAUS:
            ' SDI 500, Dias 15, no extra day and DAUS 0 give 500 * 15 * 0.02 = 150.
            sarDias = mTRABAJADOR.SueldoIntegrado * (CPERIODO.Dias + afectaFinMes - DiasIncidencia) * (0.02)
            CCONCEPTOS("SAR").Total = sarDias
        Catch EX As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' AYDE DEPORTES VALE DE DESPENSA
    ''' </summary>
    Public Function c_AYDE_Deportes_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PARAYDE As Double

            'Si esta Activo
            If CTRABAJADOR.Activo Then
                'Si es tipo SAB pago de vale de despensa por ayuda
                If CTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    'Empresa 003, sucursal 043, monto 210.0
                    If CTRABAJADOR.ClaveCompania.Trim = "003" And
                    CTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        ' Only an active SAB worker in company 003, branch 043 gets the fixed
                        ' 210.0. In every other case AYDE is left as it was, not reset to 0. The
                        ' company and branch tests use non-short-circuit And, so both Trim calls
                        ' always run.
                        PARAYDE = 210.0
                        CCONCEPTOS("AYDE").Total = PARAYDE
                    End If
                End If
            End If

        Catch EX As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' la percepcion suma todos los importes de todos los conceptos cuyo tipo sea Percepcion
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim concepto As CLS_CONCEPTO

            ' Both totals are reset before summing so a repeated call does not add onto the
            ' previous result. This must run after every perception concept has its Total for the
            ' period.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each concepto In mCONCEPTOS
                ' PERC takes perception concepts flagged Totaliza. NOGR takes perception concepts
                ' whose ClaseCon is AJUSTE whatever their Totaliza flag, so one concept can count
                ' in both.
                If concepto.TipoConcepto.Trim = "P" And concepto.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += concepto.Total
                End If
                If concepto.TipoConcepto.Trim = "P" And concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += concepto.Total
                End If
            Next

        Catch EX As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    '''la dedución suma todos los importes de todos los conceptos cuyo tipo sea Deducción 
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim concepto As CLS_CONCEPTO
            ' Resets DEDU, then adds the Total of every concept with type D and Totaliza set. Run
            ' it after all deductions are computed and before the CHEQ routines read DEDU.
            mCONCEPTOS("DEDU").Total = 0
            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "D" And concepto.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += concepto.Total
                End If
            Next

        Catch EX As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Puts net pay, PERC minus DEDU, into one of TARJ, CHEQ or TOTA according to the worker's
    ''' payment type, so PERC and DEDU must already be summed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CCONCEPTOS = mCONCEPTOS
            Dim TOTAL As Double
            TOTAL = CCONCEPTOS("PERC").Total - CCONCEPTOS("DEDU").Total
            ' All three are zeroed first, so only the matching one carries the net. Payment types
            ' are compared trimmed and upper-cased; any value other than TARJETA, CHEQUE or
            ' EFECTIVO leaves all three at 0. For example, PERC 5000 and DEDU 1200 with TipoPago
            ' "tarjeta " put 3800 in TARJ.
            CCONCEPTOS("CHEQ").Total = 0
            CCONCEPTOS("TOTA").Total = 0
            CCONCEPTOS("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                CCONCEPTOS("TARJ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CCONCEPTOS("CHEQ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CCONCEPTOS("TOTA").Total = TOTAL
            End If
        Catch EX As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same payment-type split as c_CHEQ_NOMINA_ELECTRONICA_, preceded by overdraft handling
    ''' whenever a deduction exists.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CTRABAJADOR As CLS_TRABAJADORc
            Dim CPERIODO As CLS_PERIODO
            Dim CCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CTRABAJADOR = mTRABAJADOR
            CPERIODO = mPERIODO
            CCONCEPTOS = mCONCEPTOS
            Dim TOTAL As Double
            TOTAL = CCONCEPTOS("PERC").Total - CCONCEPTOS("DEDU").Total
            ' When DEDU is 0, no overdraft call is made and SGIRO keeps the Total it already had.
            If CCONCEPTOS("DEDU").Total <> 0 Then
                Dim flag As Integer
                ' CLS_CONCEPTO.CreaSobreGiro receives the worker key, the period's current
                ' sequence, the signed net and the period key. It is called whether the net is
                ' positive or negative.
                flag = CLS_CONCEPTO.CreaSobreGiro(CTRABAJADOR.Clave.Trim, CPERIODO.SecuenciaActual, TOTAL, CPERIODO.Clave.Trim)
                'Crea el Sobre giro Automatico y Acumulacion de Saldo a Favor
                If TOTAL < 0 Then
                    ' A negative net is stored in SGIRO as a positive amount: PERC 1000 and DEDU
                    ' 1300 give TOTAL -300 and SGIRO 300, while the payment concept below still
                    ' receives -300.
                    Dim Subsidio As Double = TOTAL * -1
                    CCONCEPTOS("SGIRO").Total = Subsidio
                Else
                    CCONCEPTOS("SGIRO").Total = 0
                End If
            End If

            CCONCEPTOS("CHEQ").Total = 0
            CCONCEPTOS("TOTA").Total = 0
            CCONCEPTOS("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                CCONCEPTOS("TARJ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CCONCEPTOS("CHEQ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CCONCEPTOS("TOTA").Total = TOTAL
            End If
        Catch EX As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & EX.Message)
        End Try
    End Function

End Class
