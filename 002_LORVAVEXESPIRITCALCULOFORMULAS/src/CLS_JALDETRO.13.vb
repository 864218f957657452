' Computes one worker's payroll concept totals for a period: employer social-security provisions,
' housing-fund, year-end bonus, vacation and vacation-premium provisions, and a 2% retirement
' provision. It then sums perceptions and deductions, splits net pay by payment method, and totals
' exempt and taxable amounts. Every function reads and writes the Total of entries in the concept
' collection, keyed by concept code, and returns no value. The day-count concepts (DAUS, DINCAP,
' DVIG and the like) must be filled before the provisions run, and PERC and DEDU must be summed
' before any net-pay function reads them. Each function catches any exception, shows it in a
' message box and continues, so totals written before the failure stay as they are.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_JALDETRO : Implements I_FORMULARIO
#Region "PROVISIONES"

    ''' <summary>
    ''' Employer IMSS provision. It picks the rate set in force at the period start, using a date
    ''' filter formatted with the invariant culture so DataTable.Select parses it the same way on
    ''' any machine. It counts contribution days, reads the worker's risk premium and builds eight
    ''' partial amounts. It then writes PROIV, PROCV and their combined total PIMSP. mPERIODO is
    ''' used only for FechaInicial.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim dr As DataRow
        Dim drs() As DataRow
        Dim sr As String ''SENTENCIA

        Try


            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            ''---------------------------------------------------------------------------------------------------------------
            ''rutina 078_PIMSP_provision_IMSS PART ABN2003_TET.RPT
            ''---------------------------------------------------------------------------------------------------------------
            Dim vPORCENTAJE_CUOTA_FIJA_PATRON As Double
            Dim vPORCENTAJE_CUOTA_ESPECIE_PATRON As Double
            Dim vPORCENTAJE_PRESTACIONES_EN_DINERO As Double
            Dim vPORCENTAJE_GASTOS_MEDICOS_A_PENSIONADOS As Double
            Dim vPORCENTAJE_R_T As Double
            Dim vPORCENTAJE_CREDITOS_N_T_NO_INTEGRA As Double
            Dim vPORCENTAJE_INVALIDEZ_Y_VIDA As Double
            Dim vPORCENTAJE_INVALIDEZ_Y_VIDA_PARA_SAR As Double

            Dim vPORCENTAJE_INVALIDEZ_Y_VIDA_PARA_ISR As Double

            Dim vCUOTA_FIJA_PATRON As Double
            Dim vCUOTA_ESPECIE_PATRON As Double

            Dim vSALARIO_MINIMO As Double
            Dim vSALARIO_TOPADO As Double
            Dim vSALARIO_TOPADO_3 As Double

            Dim viCUOTA_FIJA_PATRON As Double
            Dim viCUOTA_ESPECIE_PATRON As Double



            Dim viPRESTACIONES_EN_DINERO As Double
            Dim vPRESTACIONES_EN_DINERO As Double

            Dim viGASTOS_MEDICOS_Y_PENSIONADOS As Double
            Dim vGASTOS_MEDICOS_Y_PENSIONADOS As Double

            Dim viPRIMA_R_T As Double
            Dim vPRIMA_R_T As Double

            Dim viCREDITOS_N_T_NO_INTEGR As Double
            Dim vCREDITOS_N_T_NO_INTEGR As Double

            Dim viINVALIDEZ_Y_VIDA_SAR As Double
            Dim vINVALIDEZ_Y_VIDA_SAR As Double


            Dim viINVALIDEZ_Y_VIDA_ISR As Double
            Dim vINVALIDEZ_Y_VIDA_ISR As Double


            Dim DIAS_AUS_NAS As Integer
            Dim DIAS_INCAPACIDAD_MAT_ENF As Integer
            Dim DIAS_IMSS As Double
            Dim DIAS_IMSS_N_M As Double
            Dim R_T As Double


            ''PARA DINERO DIRECTO
            Dim vPORCENTAJE_CUOTA_FIJA_PATRON_TRABAJADOR As Double
            Dim vCUOTA_FIJA_PATRON_TRABAJADOR As Double
            Dim viCUOTA_FIJA_PATRON_TRABAJADOR As Double

            ''RUTINA PIMSP_PROVISION_IMSS_.RPT 
            sr = "FECHA<=#" & lPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"
            ' Rows dated up to the period's start date are sorted newest first, so drs(0) is the
            ' rate set in force for the period. With no such row every percentage stays 0, and only
            ' the R_T-based part can be nonzero.
            drs = dbPORCIMSS.Select(sr, "FECHA DESC")
            If drs.Length > 0 Then
                dr = drs(0)
                ' These seven columns are read without a DBNull check, so a null in any of them
                ' throws, and the catch below leaves PROIV, PROCV and PIMSP unchanged.
                vPORCENTAJE_CUOTA_FIJA_PATRON = dr("cfp")
                vPORCENTAJE_CUOTA_ESPECIE_PATRON = dr("cpp")
                vPORCENTAJE_PRESTACIONES_EN_DINERO = dr("pdp")
                vPORCENTAJE_GASTOS_MEDICOS_A_PENSIONADOS = dr("crpp")
                vPORCENTAJE_R_T = dr("ivp")
                vPORCENTAJE_CREDITOS_N_T_NO_INTEGRA = dr("guard")
                vPORCENTAJE_INVALIDEZ_Y_VIDA = dr("ivst")
                ' A DBNull in retiro, cvp or APINF falls back to 0, so the steps that use these
                ' rates give 0 instead of failing.
                vPORCENTAJE_INVALIDEZ_Y_VIDA_PARA_SAR = IIf(IsDBNull(dr("retiro")) = False, dr("retiro"), 0)
                vPORCENTAJE_INVALIDEZ_Y_VIDA_PARA_ISR = IIf(IsDBNull(dr("cvp")) = False, dr("cvp"), 0)
                vGASTOS_MEDICOS_Y_PENSIONADOS = IIf(IsDBNull(dr("APINF")) = False, dr("APINF"), 0)

            End If

            ''PROVISION IMSS
            DIAS_AUS_NAS = lCONCEPTOS("DAUS").Total

            ''PROVISIONES 

            DIAS_INCAPACIDAD_MAT_ENF = lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total

            ' Contribution days are the sum of five day concepts. Steps 1 to 4 subtract only
            ' incapacity days, while steps 5 to 8 also subtract DAUS absences. For example, with
            ' 15 contribution days, 1 absence and 2 incapacity days, steps 1 to 4 use 13 days and
            ' steps 5 to 8 use 12.
            DIAS_IMSS = lCONCEPTOS("DVIG").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("DIASC").Total


            ' Only the first matching employer-register row is used. With no row, R_T is 0, so
            ' step 5 contributes nothing.
            drs = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If drs.Length > 0 Then
                dr = drs(0)
                R_T = dr("RIESGO_TRABAJO")
            Else
                R_T = 0
            End If


            ' Both limits derive from the daily UMA. If UMA_Diario were 100, salaries at or above
            ' 2500 count as capped in steps 6 and 8, and step 2 charges only the part above 300.
            vSALARIO_MINIMO = gPARAMS02.UMA_Diario
            vSALARIO_TOPADO = vSALARIO_MINIMO * 25
            vSALARIO_TOPADO_3 = vSALARIO_MINIMO * 3
            ''' PASO 1

            viCUOTA_FIJA_PATRON = vSALARIO_MINIMO * (DIAS_IMSS - DIAS_INCAPACIDAD_MAT_ENF) * (vPORCENTAJE_CUOTA_FIJA_PATRON / 100)

            ''' PASO 2

            If mTRABAJADOR.SueldoIntegrado > vSALARIO_TOPADO_3 Then
                ' Only the excess over three UMA is charged. With salary 500, UMA 100, 15 days and
                ' no incapacity: (500 - 300) * 15 * pct / 100.
                viCUOTA_ESPECIE_PATRON = (mTRABAJADOR.SueldoIntegrado - vSALARIO_TOPADO_3) * (DIAS_IMSS - DIAS_INCAPACIDAD_MAT_ENF) * (vPORCENTAJE_CUOTA_ESPECIE_PATRON / 100)
            Else
                viCUOTA_ESPECIE_PATRON = 0
            End If

            ''' PASO 3

            viPRESTACIONES_EN_DINERO = mTRABAJADOR.SueldoIntegrado * (DIAS_IMSS - DIAS_INCAPACIDAD_MAT_ENF) * (vPORCENTAJE_PRESTACIONES_EN_DINERO / 100)

            ''' PASO 4

            viGASTOS_MEDICOS_Y_PENSIONADOS = mTRABAJADOR.SueldoIntegrado * (DIAS_IMSS - DIAS_INCAPACIDAD_MAT_ENF) * (vPORCENTAJE_GASTOS_MEDICOS_A_PENSIONADOS / 100)

            ''' PASO 5 rt

            viPRIMA_R_T = mTRABAJADOR.SueldoIntegrado * (DIAS_IMSS - (DIAS_AUS_NAS + DIAS_INCAPACIDAD_MAT_ENF)) * (R_T / 100)

            ''' PASO 6

            If mTRABAJADOR.SueldoIntegrado >= vSALARIO_TOPADO Then
                ' At or above the 25-UMA cap, the base is the UMA multiplied by the ivst value.
                ' Below it, the integrated salary is the base. Both are applied to days net of
                ' absences and incapacity and multiplied by the ivp percentage; the result becomes
                ' PROIV.
                viINVALIDEZ_Y_VIDA_ISR = vSALARIO_MINIMO * vPORCENTAJE_INVALIDEZ_Y_VIDA * (DIAS_IMSS - (DIAS_AUS_NAS + DIAS_INCAPACIDAD_MAT_ENF)) * (vPORCENTAJE_R_T / 100)
            Else
                viINVALIDEZ_Y_VIDA_ISR = mTRABAJADOR.SueldoIntegrado * (DIAS_IMSS - (DIAS_AUS_NAS + DIAS_INCAPACIDAD_MAT_ENF)) * (vPORCENTAJE_R_T / 100)
            End If

            ''' PASO 7

            viCREDITOS_N_T_NO_INTEGR = mTRABAJADOR.SueldoIntegrado * (DIAS_IMSS - (DIAS_AUS_NAS + DIAS_INCAPACIDAD_MAT_ENF)) * (vPORCENTAJE_CREDITOS_N_T_NO_INTEGRA / 100)

            ''' PASO 8

            If mTRABAJADOR.SueldoIntegrado >= vSALARIO_TOPADO Then
                ' Same cap test as step 6, but the percentage is cvp. The result becomes PROCV.
                vINVALIDEZ_Y_VIDA_ISR = vSALARIO_MINIMO * vPORCENTAJE_INVALIDEZ_Y_VIDA * (DIAS_IMSS - (DIAS_AUS_NAS + DIAS_INCAPACIDAD_MAT_ENF)) * (vPORCENTAJE_INVALIDEZ_Y_VIDA_PARA_ISR / 100)
                vPRESTACIONES_EN_DINERO = vSALARIO_MINIMO * vPORCENTAJE_INVALIDEZ_Y_VIDA * (DIAS_IMSS) * (vGASTOS_MEDICOS_Y_PENSIONADOS / 100)
            Else
                vINVALIDEZ_Y_VIDA_ISR = mTRABAJADOR.SueldoIntegrado * (DIAS_IMSS - (DIAS_AUS_NAS + DIAS_INCAPACIDAD_MAT_ENF)) * (vPORCENTAJE_INVALIDEZ_Y_VIDA_PARA_ISR / 100)
                vPRESTACIONES_EN_DINERO = mTRABAJADOR.SueldoIntegrado * (DIAS_IMSS) * (vGASTOS_MEDICOS_Y_PENSIONADOS / 100)
            End If

            lCONCEPTOS("PROIV").Total = viINVALIDEZ_Y_VIDA_ISR ''No acumula ni se suma al final
            lCONCEPTOS("PROCV").Total = vINVALIDEZ_Y_VIDA_ISR ''No acumula ni se suma al final
            ' PIMSP adds steps 1 to 7 and the step-8 amount, so the PROIV and PROCV values are
            ' counted inside it as well.
            lCONCEPTOS("PIMSP").Total = viCUOTA_FIJA_PATRON + viCUOTA_ESPECIE_PATRON + viPRESTACIONES_EN_DINERO + viGASTOS_MEDICOS_Y_PENSIONADOS + viPRIMA_R_T + viINVALIDEZ_Y_VIDA_ISR + viCREDITOS_N_T_NO_INTEGR + vINVALIDEZ_Y_VIDA_ISR


        Catch ex As Exception
            ' All three writes come after every calculation, so any earlier exception leaves
            ' PROIV, PROCV and PIMSP with their previous values.
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Housing-fund provision: 5% of the integrated salary over contribution days minus absences.
    ''' Unlike IMSS, incapacity days are not subtracted. Example: salary 400, 15 days, 1 absence
    ''' gives 400 * 14 * 0.05 = 280.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            Dim vDIAS_AUS_NAS As Integer
            Dim vDIAS_IMSS As Double

            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS

            ''---------------------------------------------------------------------------------------------------------------
            ''rutina 078_PINFP_PROVISION_INFONAVIT.RPT
            ''---------------------------------------------------------------------------------------------------------------

            vDIAS_AUS_NAS = lCONCEPTOS("DAUS").Total

            vDIAS_IMSS = lCONCEPTOS("DVIG").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("DIASC").Total


            'DE TODAS MANERAS La variable en el formulario con este calculo se
            'utiliza en la sumatoria de otros

            lCONCEPTOS("PINFP").Total = lTRABAJADOR.SueldoIntegrado * (vDIAS_IMSS - vDIAS_AUS_NAS) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Year-end bonus provision. The bonus days for the worker type and seniority range are
    ''' prorated over 365 days and multiplied by the paid days (DNOM + DPEND + SEPD) and the plain
    ''' daily salary. Example: 15 bonus days, 15 paid days, salary 200 gives 15 / 365 * 15 * 200 ≈
    ''' 123.29.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim vRangoAntiguedad As Integer
            Dim vAguinaldo As Integer
            Dim drs() As DataRow
            Dim sr As String ''SENTENCIA

            lCONCEPTOS = mCONCEPTOS

            ' Years are counted by completed anniversaries of FechaIngreso. The + 1 makes the first
            ' year range 1.
            vRangoAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim vImporte As Double


            ' The seniority range is compared as a quoted text value, and the worker type is
            ' trimmed first, so table rows must hold exactly these forms to match.
            sr = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vRangoAntiguedad & "'"
            drs = dbTIPOSINTEGRACION.Select(sr)
            If drs.Length > 0 Then
                ' vAguinaldo is an Integer, so a fractional day count from the table is rounded on
                ' assignment.
                vAguinaldo = drs(0)("dias_aguinaldo")
                vImporte = vAguinaldo / 365 * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("SEPD").Total) * mTRABAJADOR.SueldoDiario

            End If

            ' With no matching row, vImporte is still 0, so PROAG is overwritten with 0 instead of
            ' keeping an earlier value.
            lCONCEPTOS("PROAG").Total = vImporte

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Uses the same lookup and formula as PROAG but writes AGUI. Any change to one should be
    ''' weighed against the other so the two stay consistent.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            lCONCEPTOS = mCONCEPTOS

            Dim vRangoAntiguedad As Integer
            Dim vAguinaldo As Integer

            Dim vImporte As Double
            Dim drs() As DataRow
            Dim sr As String ''SENTENCIA


            ' Seniority is counted as completed anniversaries up to the period end, plus one,
            ' exactly as in the other seniority-based provisions.
            vRangoAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            sr = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vRangoAntiguedad & "'"
            drs = dbTIPOSINTEGRACION.Select(sr)
            If drs.Length > 0 Then
                vAguinaldo = drs(0)("dias_aguinaldo")
                vImporte = vAguinaldo / 365 * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("SEPD").Total) * mTRABAJADOR.SueldoDiario

            End If

            lCONCEPTOS("AGUI").Total = vImporte

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Vacation provision: dias_vacaciones / 365 times paid days times the daily salary. Example:
    ''' 12 days, 15 paid days, salary 200 gives ≈ 98.63. With no matching table row, PVAC is set to
    ''' 0.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vImporte As Double
        Dim vRangoAntiguedad As Integer
        Dim vVacaciones As Integer
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim drs() As DataRow
        Dim sr As String ''SENTENCIA


        Try

            lCONCEPTOS = mCONCEPTOS

            ''---------------------------------------------------------------------------------------------------------------
            ''rutina 078_PVAC_PROVISION_VACACIONES.RPT
            ''---------------------------------------------------------------------------------------------------------------

            vRangoAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            sr = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vRangoAntiguedad & "'"
            drs = dbTIPOSINTEGRACION.Select(sr)
            If drs.Length > 0 Then
                vVacaciones = drs(0)("dias_vacaciones")
                vImporte = vVacaciones / 365 * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS("PVAC").Total = vImporte

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Vacation-premium provision: the vacation amount from PVAC's formula multiplied by
    ''' porcentaje_prima / 100. Example: 12 days, 15 paid days, salary 200, 25% gives 12 * 15 * 200
    ''' / 365 * 0.25 ≈ 24.66.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vImporte As Double
        Dim vportentaje As Double
        Dim vRangoAntiguedad As Integer
        Dim vVacaciones As Integer
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim drs() As DataRow
        Dim sr As String ''SENTENCIA


        Try

            lCONCEPTOS = mCONCEPTOS

            ''---------------------------------------------------------------------------------------------------------------
            ''rutina 078_PROPV_PROVISION_PRIMA_VACACIONES PART ABN2003_TET.RPT
            ''---------------------------------------------------------------------------------------------------------------
            vRangoAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            sr = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vRangoAntiguedad & "'"
            drs = dbTIPOSINTEGRACION.Select(sr)
            If drs.Length > 0 Then
                vVacaciones = drs(0)("dias_vacaciones")
                vportentaje = drs(0)("porcentaje_prima")
                vImporte = vVacaciones / 365 * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("SEPD").Total) * mTRABAJADOR.SueldoDiario * (vportentaje / 100)
            End If

            lCONCEPTOS("PROPV").Total = vImporte
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Retirement provision: 2% of the integrated salary over contribution days minus absences.
    ''' Example: salary 400, 15 days, 1 absence gives 400 * 14 * 0.02 = 112.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            lCONCEPTOS = mCONCEPTOS

            ''---------------------------------------------------------------------------------------------------------------
            ''rutina 078_SAR_PROVISION_SAR.RPT
            ''---------------------------------------------------------------------------------------------------------------

            Dim DIAS_AUS_NAS As Integer
            Dim DIAS_IMSS As Double
            Dim vIMPORTE As Double


            DIAS_AUS_NAS = lCONCEPTOS("DAUS").Total

            DIAS_IMSS = lCONCEPTOS("DVIG").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("DIASC").Total

            vIMPORTE = mTRABAJADOR.SueldoIntegrado * (DIAS_IMSS - DIAS_AUS_NAS) * (2 / 100)

            lCONCEPTOS("SAR").Total = vIMPORTE

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)

        End Try


    End Function
#End Region
    ''' <summary>
    ''' PERC and NOGR are zeroed first so that repeated runs do not accumulate. PERC sums
    ''' perceptions (type P) marked Totaliza. NOGR sums perceptions whose class is AJUSTE, whether
    ''' or not they are marked Totaliza, so a concept can count in both.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lCONCEPTO As CLS_CONCEPTO


            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each lCONCEPTO In mCONCEPTOS
                If lCONCEPTO.TipoConcepto.Trim = "P" And lCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += lCONCEPTO.Total
                End If

                If lCONCEPTO.TipoConcepto.Trim = "P" And lCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += lCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)


        End Try


    End Function
    ''' <summary>
    ''' DEDU is zeroed and then rebuilt from every deduction (type D) marked Totaliza. Net-pay
    ''' functions depend on this running first.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lCONCEPTO As CLS_CONCEPTO

            mCONCEPTOS("DEDU").Total = 0

            For Each lCONCEPTO In mCONCEPTOS
                If lCONCEPTO.TipoConcepto.Trim = "D" And lCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += lCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)


        End Try

    End Function
    ''' <summary>
    ''' Net is PERC minus DEDU. All three payment outputs are zeroed, and then the one matching
    ''' TipoPago, compared without case, receives the net. Any other payment type leaves all three
    ''' at 0. A negative net is passed through unchanged.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lNETO As Double

        Try
            lCONCEPTOS = mCONCEPTOS
            lNETO = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total

            lCONCEPTOS("CHEQ").Total = 0
            lCONCEPTOS("TOTA").Total = 0
            lCONCEPTOS("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                lCONCEPTOS("TARJ").Total = lNETO
            Else
                If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    lCONCEPTOS("CHEQ").Total = lNETO
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        lCONCEPTOS("TOTA").Total = lNETO
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)


        End Try


    End Function
    ''' <summary>
    ''' Variant of the net split. When DEDU is nonzero, it first calls CLS_CONCEPTO.CreaSobreGiro
    ''' with the worker key, the current period sequence, the net and the period key. It stores a
    ''' negative net as a positive SGIRO, for example PERC 1000 and DEDU 1200 give SGIRO 200. When
    ''' DEDU is 0, SGIRO is left untouched.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lNETO As Double
        Dim lNumConceptoSobreGiro As Integer

        Try

            Dim vSOBRE_FILTRO As Double
            Dim vRESTA As Double

            Dim lPERIODO As CLS_PERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc

            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lNETO = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total

            If lCONCEPTOS("DEDU").Total <> 0 Then
                lNumConceptoSobreGiro = CLS_CONCEPTO.CreaSobreGiro(lTRABAJADOR.Clave.Trim, lPERIODO.SecuenciaActual, lNETO, lPERIODO.Clave.Trim)

                If lNETO < 0 Then
                    vSOBRE_FILTRO = lNETO * -1
                    lCONCEPTOS("SGIRO").Total = vSOBRE_FILTRO
                Else
                    lCONCEPTOS("SGIRO").Total = 0
                End If
            End If
            lCONCEPTOS("CHEQ").Total = 0
            lCONCEPTOS("TOTA").Total = 0
            lCONCEPTOS("TARJ").Total = 0


            ' The paid amount is still lNETO, so in the example above TARJ receives -200.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                lCONCEPTOS("TARJ").Total = lNETO
            Else
                If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    lCONCEPTOS("CHEQ").Total = lNETO
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        lCONCEPTOS("TOTA").Total = lNETO
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Applies only to card or check payment: PERC minus concepts 51, 59, 65 and REDO. For any
    ''' other payment type CHEQ1 keeps its previous value.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lCONCEPTOS = mCONCEPTOS
                lCONCEPTOS("CHEQ1").Total = lCONCEPTOS("PERC").Total - (lCONCEPTOS("51").Total + lCONCEPTOS("59").Total + lCONCEPTOS("65").Total + lCONCEPTOS("REDO").Total)

            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Only cash payers get TOTA = PERC - DEDU. Unlike the net-split functions above, TOTA is not
    ''' zeroed for other payment types.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                lCONCEPTOS = mCONCEPTOS
                lCONCEPTOS("TOTA").Total = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)


        End Try


    End Function

    ''' <summary>
    ''' Adds the exempt part of every perception with a nonzero total, plus concept 49 whatever its
    ''' type or total. EXEN is rebuilt from 0 on each run.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim lEXCENTO As Double
            Dim lCONCEPTO As CLS_CONCEPTO

            lEXCENTO = 0
            For Each lCONCEPTO In mCONCEPTOS
                If (lCONCEPTO.TipoConcepto.Trim = "P" And lCONCEPTO.Total <> 0) Or lCONCEPTO.Clave.Trim = "49" Then
                    lEXCENTO += lCONCEPTO.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = lEXCENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)


        End Try


    End Function
    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage. Example: EXEN 1000 with factor 53 gives EXDED
    ''' 530 and EXNDE 470. With a factor of 0, both keep their previous values. EXEN must already be
    ''' computed.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try


            lCONCEPTOS = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim mPorcSubsidio As Double
                mPorcSubsidio = gPARAMS02.FactorSubcidio / 100
                Dim vDeducible As Double
                Dim vNoDeducible As Double

                vDeducible = lCONCEPTOS("EXEN").Total * mPorcSubsidio
                vNoDeducible = lCONCEPTOS("EXEN").Total - vDeducible

                lCONCEPTOS("EXDED").Total = vDeducible
                lCONCEPTOS("EXNDE").Total = vNoDeducible
            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)


        End Try


    End Function

    ''' <summary>
    ''' Groups taxable amounts by Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3. Any other
    ''' value is ignored, and all three totals are rebuilt from 0 on each run.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim lPGR1 As Double
            Dim lPGR2 As Double
            Dim lPGR3 As Double
            Dim lCONCEPTO As CLS_CONCEPTO
            lPGR1 = 0
            lPGR2 = 0
            lPGR3 = 0

            For Each lCONCEPTO In mCONCEPTOS
                Select Case lCONCEPTO.Reglamento


                    Case 80
                        lPGR1 += lCONCEPTO.Gravado

                    Case 86
                        lPGR2 += lCONCEPTO.Gravado

                    Case 79
                        lPGR3 += lCONCEPTO.Gravado


                End Select
            Next
            mCONCEPTOS("PGR1").Total = lPGR1
            mCONCEPTOS("PGR2").Total = lPGR2
            mCONCEPTOS("PGR3").Total = lPGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)


        End Try


    End Function

End Class
