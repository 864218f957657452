' Computes one worker's payroll concepts for one period. Each method reads and writes the Total,
' and sometimes Cap1, Exento or Gravado, of entries in a shared concept collection keyed by code
' strings. The day counts feed later steps. DPXP counts paternity rows in the global absence
' table, and DVIG subtracts DPXP from worked days. DAUS and DINCAP then subtract captured days
' from DVIG, so DVIG must be computed before them. The provisions read DAUS, DINCAP, DVIG, DVAC
' and DPEND together with global rate tables, and CHEQ needs PERC and DEDU first. Every method
' catches any exception and shows it in a message box, keeping whatever it had already written.
Imports System.math
Imports LORVAVEX.ESPIRIT.CALCULO.TABLAS

Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' When DPXP was captured by hand, its Cap1 becomes the total. Otherwise it counts this
    ''' worker's absence rows of type 'PP' inside the cut-off window and stores that count in both
    ''' Cap1 and Total, so a later captured run sees the computed value.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Dim xFECHA_INICIAL, xFECHA_FINAL As Date
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As TABLAS.CLS_PERIODO
        Dim xCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS
        Try
            xTRABAJADOR = mTRABAJADOR
            xCONCEPTOS = mCONCEPTOS
            xPERIODO = mPERIODO
            Dim xDIAS As Integer = 0
            If xCONCEPTOS("DPXP").Capturado Then
                xCONCEPTOS("DPXP").Total = xCONCEPTOS("DPXP").Cap1
            Else
                ' Setting "A" uses the period's cut-off dates. Any other value uses the period's
                ' own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFECHA_INICIAL = xPERIODO.FechaCorteInicial
                    xFECHA_FINAL = xPERIODO.FechaCorteFinal
                Else
                    xFECHA_INICIAL = xPERIODO.FechaInicial
                    xFECHA_FINAL = xPERIODO.FechaFinal
                End If
                ' A last movement inside the window moves the start forward. For example, a window
                ' running from day 1 to day 15 with a movement on day 8 counts only days 8 to 15.
                ' A movement outside the window leaves the start unchanged.
                If xTRABAJADOR.FechaUltimoMov >= xFECHA_INICIAL And xTRABAJADOR.FechaUltimoMov <= xFECHA_FINAL Then
                    xFECHA_INICIAL = xTRABAJADOR.FechaUltimoMov
                End If
                ' The worker key is trimmed and placed between quotes. Both bounds are inclusive,
                ' and the dates are written as day/month/year text inside the filter expression.
                Dim xFILTRO As String = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(xFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='PP')"
                Dim xROWs As DataRow() = gdtAUSENTISMOSc.Select(xFILTRO)
                ' Each matching row counts as one day, so two rows with the same date add two
                ' days.
                xDIAS = xROWs.Length
                xCONCEPTOS("DPXP").Cap1 = xDIAS
                xCONCEPTOS("DPXP").Total = xDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the DVIG days in this order. A captured DVIG wins. Otherwise, if concept "50" is
    ''' captured, DVIG is a fixed 15. Otherwise it is the worker's worked days minus DPXP. DVAC is
    ''' also taken off only in one case: the confidence-pay setting is on, the worker type is CA or
    ''' CAA, and the period ends a month. DPXP, and DVAC in that branch, must already hold their
    ''' totals.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As TABLAS.CLS_PERIODO,
                                                      ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mANUALES As TABLAS.CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("DVIG").Capturado Then
                xCONCEPTOS("DVIG").Total = xCONCEPTOS("DVIG").Cap1
            ElseIf xCONCEPTOS("50").Capturado Then
                xCONCEPTOS("DVIG").Total = 15
            Else
                If gPARAMS02.PagoConfianza Then
                    If (xTRABAJADOR.TipoTrabajador.Trim = "CA" Or xTRABAJADOR.TipoTrabajador.Trim = "CAA") And xPERIODO.IsMesFin Then
                        ' For example, a 15-day period with 16 worked days, DVAC 3 and DPXP 1
                        ' gives 16 - 3 - 1 = 12. With 15 worked days the else branch gives 15 - 1
                        ' = 14, and DVAC is not subtracted.
                        If xPERIODO.Dias >= 15 And xTRABAJADOR.DiasTrabajados > 15 Then
                            xCONCEPTOS("DVIG").Total = xTRABAJADOR.DiasTrabajados - xCONCEPTOS("DVAC").Total - xCONCEPTOS("DPXP").Total
                        Else
                            xCONCEPTOS("DVIG").Total = xTRABAJADOR.DiasTrabajados - xCONCEPTOS("DPXP").Total
                        End If
                    Else
                        xCONCEPTOS("DVIG").Total = xTRABAJADOR.DiasTrabajados - xCONCEPTOS("DPXP").Total
                    End If
                Else
                    xCONCEPTOS("DVIG").Total = xTRABAJADOR.DiasTrabajados - xCONCEPTOS("DPXP").Total
                End If
            End If
            ' This check runs after every branch, including captured values and the fixed 15. For
            ' example, DVIG 2 with DVAC 5 sets Cap1 to 7 and Total to 0.
            If xCONCEPTOS("DVIG").Total < 0 Or xCONCEPTOS("DVAC").Total > xCONCEPTOS("DVIG").Total Then
                xCONCEPTOS("DVIG").Cap1 = 7
                xCONCEPTOS("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When DAUS has a captured flag or a nonzero Cap1, its total is Cap1 plus the worker's absence
    ''' days, and only Cap1 is taken from DVIG. For example, Cap1 2, worker days 1 and DVIG 15 give
    ''' DAUS 3 and DVIG 13. Calling it twice subtracts from DVIG twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As TABLAS.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xTRABAJADOR = mTRABAJADOR
            xCONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("DAUS").Cap1 <> 0 Or xCONCEPTOS("DAUS").Capturado Then
                xCONCEPTOS("DAUS").Total = xCONCEPTOS("DAUS").Cap1 + xTRABAJADOR.DiasAusentismo
                xCONCEPTOS("DVIG").Total = xCONCEPTOS("DVIG").Total - xCONCEPTOS("DAUS").Cap1
            Else
                ' With nothing captured, DVIG is left as it is and DAUS just mirrors the worker's
                ' absence days.
                xCONCEPTOS("DAUS").Total = xTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC. No captured value can override it.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As TABLAS.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            xCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like DAUS, except the captured Cap1 replaces the worker's disability days instead of
    ''' adding to them. For example, Cap1 3 with DVIG 13 gives DINCAP 3 and DVIG 10. This must run
    ''' after DVIG has been set.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As TABLAS.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("DINCAP").Cap1 <> 0 Or xCONCEPTOS("DINCAP").Capturado Then
                xCONCEPTOS("DINCAP").Total = xCONCEPTOS("DINCAP").Cap1
                xCONCEPTOS("DVIG").Total = xCONCEPTOS("DVIG").Total - xCONCEPTOS("DINCAP").Cap1
            Else
                xCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the social-security employer provision from eight parts and writes it to PIMSP. The
    ''' disability/life part and the medical-expense part are also stored in PROIV and PROCV. Rates
    ''' come from the newest row of dbPORCIMSS, and the risk rate comes from the worker's row in
    ''' gdtREgPATRONALES. DAUS, DINCAP, DVIG, DVAC and DPEND must be computed beforehand.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As TABLAS.CLS_PERIODO,
                                             mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xPERIODO As CLS_PERIODO
        Try
            xPERIODO = mPERIODO
            xCONCEPTOS = mCONCEPTOS

            Dim xSALARIO_MINIMO_DF As Double = gPARAMS02.SalarioMinimoDf

            Dim xDSPORCIMSS As DataRow()
            Dim xDRPORCIMSS As DataRow

            Dim xTOTAL_DIAS As Integer
            Dim xDIAS_FALTA As Integer
            Dim xDIAS_A_PAGAR As Integer
            Dim xCUOTA_FIJA As Double
            Dim xEXCEDENTE_DE_3_SMDF As Double
            Dim xPRESTACIONES_EN_DINERO As Double
            Dim xGASTOS_MEDICOS_PENSIONADOS As Double
            Dim xPENSIONADOS As Double
            Dim xINVALIDEZ_Y_VIDA As Double
            Dim xGUARDERIAS As Double
            Dim xRETIROS As Double
            Dim xCESANTIA_Y_VEJEZ As Double
            Dim xGASTOS_MEDICOS As Double
            Dim xAPORTACIONES_INFONAVIT As Double
            Dim xPROVISION_IMSS As Double

            Dim xRIESGO_DE_TRABAJO_DIAS_TRABAJADOS As Double

            Dim xLIMITE_INFERIOR_SUELDO_INTEGRADO As Double
            Dim xRIESGO_TRABAJO As Double
            Dim xCOMPLEMENTO_SUELDO As Double

            ' The threshold is 25 times the SalarioMinimoDf parameter, and the complement is 3
            ' times it. With a value of 100 these are 2500 and 300.
            xLIMITE_INFERIOR_SUELDO_INTEGRADO = xSALARIO_MINIMO_DF * 25
            xCOMPLEMENTO_SUELDO = xSALARIO_MINIMO_DF * 3

            ' Takes the newest rate row dated on or before the period start. With no row, every
            ' rate stays 0 and those parts add nothing.
            xDSPORCIMSS = dbPORCIMSS.Select("FECHA<=#" & xPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If xDSPORCIMSS.Length > 0 Then
                xDRPORCIMSS = xDSPORCIMSS(0)
                ' The columns read without a DBNull check are converted straight to Double. A null
                ' there raises an error, which is caught below before any concept is written. Only
                ' retiro, cvp and APINF fall back to 0.
                xCUOTA_FIJA = xDRPORCIMSS.Item("cfp")                          '% CUOTA FIJA PATRONAL
                xEXCEDENTE_DE_3_SMDF = xDRPORCIMSS.Item("cpp")                 '% EXCEDENTE DE 3 SMDF PATRONAL
                xGASTOS_MEDICOS_PENSIONADOS = xDRPORCIMSS.Item("pdp")          '% GASTOS MEDICOS PENSIONADOS PATRONAL
                xPRESTACIONES_EN_DINERO = xDRPORCIMSS.Item("crpp")             '% PRESTACION EN DINERO PATRONAL
                xINVALIDEZ_Y_VIDA = xDRPORCIMSS.Item("ivp")                    '% INVALIDEZ Y VIDA PATRONAL
                xGUARDERIAS = xDRPORCIMSS.Item("guard")                        '% GUARDERIAS Y PRESTACIONES SOCIALES PARA TRABAJADOR
                xCESANTIA_Y_VEJEZ = xDRPORCIMSS.Item("ivst")                   '% CESANTIA Y VEJES PARA TRABAJADOR
                xRETIROS = IIf(Not IsDBNull(xDRPORCIMSS.Item("retiro")), xDRPORCIMSS.Item("retiro"), 0)    ' % RETIRO PATRONAL
                xGASTOS_MEDICOS = IIf(Not IsDBNull(xDRPORCIMSS.Item("cvp")), xDRPORCIMSS.Item("cvp"), 0)    ' % GASTOS MEDICOS PATRONAL
                xAPORTACIONES_INFONAVIT = IIf(Not IsDBNull(xDRPORCIMSS.Item("APINF")), xDRPORCIMSS.Item("APINF"), 0)    ' % APORTACION INFONAVIT PATRONAL
            End If

            ' CInt rounds fractional totals to the nearest even integer at .5, so 2.5 becomes 2.
            xDIAS_FALTA = CInt(xCONCEPTOS("DAUS").Total)
            xDIAS_A_PAGAR = CInt(xCONCEPTOS("DINCAP").Total)

            ' The same array variable is reused for the worker's row. Only the first match is
            ' used, and a missing row gives a risk rate of 0.
            xDSPORCIMSS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If xDSPORCIMSS.Length > 0 Then
                xDRPORCIMSS = xDSPORCIMSS(0)                     ' PORCENTAJE DE RIESGO DE TRABAJO DEL TRABAJADOR
                xRIESGO_TRABAJO = xDRPORCIMSS.Item("RIESGO_TRABAJO")
            Else
                xRIESGO_TRABAJO = 0
            End If

            ' The first day base removes only disability days. For example, a 15-day period with
            ' DINCAP 2 gives 13 days for the fixed fee, excess, pensioner-medical and cash-benefit
            ' parts.
            xTOTAL_DIAS = xPERIODO.Dias - xDIAS_A_PAGAR
            ' The fixed fee uses the minimum-wage parameter, not the worker's salary. For example,
            ' 100 × 13 days × 20% = 260.
            xCUOTA_FIJA = xSALARIO_MINIMO_DF * xTOTAL_DIAS * (xCUOTA_FIJA / 100)

            ' Only the part of the integrated salary above 3 times the minimum is charged. For
            ' example, 500 against 300 charges 200 × 13 days × rate%. A salary at or below 300
            ' gives 0.
            If mTRABAJADOR.SueldoIntegrado > xCOMPLEMENTO_SUELDO Then
                xEXCEDENTE_DE_3_SMDF = (mTRABAJADOR.SueldoIntegrado - xCOMPLEMENTO_SUELDO) * xTOTAL_DIAS * (xEXCEDENTE_DE_3_SMDF / 100)
            Else
                xEXCEDENTE_DE_3_SMDF = 0
            End If

            xGASTOS_MEDICOS_PENSIONADOS = mTRABAJADOR.SueldoIntegrado * xTOTAL_DIAS * (xGASTOS_MEDICOS_PENSIONADOS / 100)

            xPRESTACIONES_EN_DINERO = mTRABAJADOR.SueldoIntegrado * xTOTAL_DIAS * (xPRESTACIONES_EN_DINERO / 100)

            ' The second base removes absences as well. For example, 15 - (2 + 1) = 12 days for
            ' the risk, disability/life, childcare and medical parts.
            xTOTAL_DIAS = xPERIODO.Dias - (xDIAS_A_PAGAR + xDIAS_FALTA)
            xRIESGO_DE_TRABAJO_DIAS_TRABAJADOS = mTRABAJADOR.SueldoIntegrado * xTOTAL_DIAS * (xRIESGO_TRABAJO / 100)

            ' At or above the 25-times threshold, the base is the minimum-wage parameter
            ' multiplied by the ivst rate value instead of the worker's integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= xLIMITE_INFERIOR_SUELDO_INTEGRADO Then
                xINVALIDEZ_Y_VIDA = xSALARIO_MINIMO_DF * xCESANTIA_Y_VEJEZ * xTOTAL_DIAS * (xINVALIDEZ_Y_VIDA / 100)
            Else
                xINVALIDEZ_Y_VIDA = mTRABAJADOR.SueldoIntegrado * xTOTAL_DIAS * (xINVALIDEZ_Y_VIDA / 100)
            End If

            xGUARDERIAS = mTRABAJADOR.SueldoIntegrado * xTOTAL_DIAS * (xGUARDERIAS / 100)

            ' The same threshold switch applies here. In this branch the days are DVIG + DVAC +
            ' DPEND with the APINF rate rather than the second day base.
            If mTRABAJADOR.SueldoIntegrado >= xLIMITE_INFERIOR_SUELDO_INTEGRADO Then
                xGASTOS_MEDICOS = xSALARIO_MINIMO_DF * xCESANTIA_Y_VEJEZ * xTOTAL_DIAS * (xGASTOS_MEDICOS / 100)
                xPENSIONADOS = xSALARIO_MINIMO_DF * xCESANTIA_Y_VEJEZ * (xCONCEPTOS("DVIG").Total + xCONCEPTOS("DVAC").Total + xCONCEPTOS("DPEND").Total) * (xAPORTACIONES_INFONAVIT / 100)
            Else
                xGASTOS_MEDICOS = mTRABAJADOR.SueldoIntegrado * xTOTAL_DIAS * (xGASTOS_MEDICOS / 100)
                xPENSIONADOS = mTRABAJADOR.SueldoIntegrado * (xCONCEPTOS("DVIG").Total + xCONCEPTOS("DVAC").Total + xCONCEPTOS("DPEND").Total) * (xAPORTACIONES_INFONAVIT / 100)
            End If

            xCONCEPTOS("PROIV").Total = xINVALIDEZ_Y_VIDA
            xCONCEPTOS("PROCV").Total = xGASTOS_MEDICOS
            ' Each part is already a money amount for the period, so the provision is their plain
            ' sum.
            xPROVISION_IMSS = xCUOTA_FIJA _
                                + xEXCEDENTE_DE_3_SMDF _
                                + xGASTOS_MEDICOS_PENSIONADOS _
                                + xPRESTACIONES_EN_DINERO _
                                + xRIESGO_DE_TRABAJO_DIAS_TRABAJADOS _
                                + xINVALIDEZ_Y_VIDA _
                                + xGUARDERIAS _
                                + xGASTOS_MEDICOS
            xCONCEPTOS("PIMSP").Total = xPROVISION_IMSS
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The housing provision is 5% of the integrated salary times the period days minus absences.
    ''' For example, 400 × (15 - 1) × 0.05 = 280. Disability days are not removed here.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            Dim xDIAS_FALTA As Integer
            xCONCEPTOS = mCONCEPTOS
            xDIAS_FALTA = CInt(xCONCEPTOS("DAUS").Total)
            xCONCEPTOS("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - xDIAS_FALTA) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the year-end bonus. Days come from the integration table for the worker type and
    ''' seniority, and the amount is days/365 × (DVIG + DVAC + DPEND) × daily salary. For example,
    ''' 15/365 × 15 × 300 ≈ 184.93. With no matching row the amount stays 0 and 0 is still written.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS
        Try
            Dim xANTIGUEDAD As Integer
            Dim xDIAS_AGUINALDO As Integer
            Dim xMONTO As Double
            Dim xDSTIPOS_INTEGRACION As DataRow()

            xCONCEPTOS = mCONCEPTOS
            ' Seniority counts completed anniversaries up to the period end, plus one. Hired in
            ' December with a period ending the next January gives 0 + 1 = 1.
            xANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Seniority is compared as quoted text. A seniority with no row for that worker type
            ' gives no match, and the result is 0.
            xDSTIPOS_INTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xANTIGUEDAD & "'")
            If xDSTIPOS_INTEGRACION.Length > 0 Then
                xDIAS_AGUINALDO = xDSTIPOS_INTEGRACION(0).Item("dias_aguinaldo")
                xMONTO = xDIAS_AGUINALDO / 365 * (xCONCEPTOS("DVIG").Total + xCONCEPTOS("DVAC").Total + xCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            xCONCEPTOS("PROAG").Total = xMONTO
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup and formula as PROAG but writes the result to AGUI. Each method does
    ''' its own table lookup, so the two agree only while the table and day concepts are unchanged
    ''' between calls.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS
        Try
            Dim xANTIGUEDAD As Integer
            Dim xDIAS_AGUINALDO As Integer
            Dim xMONTO As Double
            Dim xDSTIPOS_INTEGRACION As DataRow()
            xCONCEPTOS = mCONCEPTOS
            xANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            xDSTIPOS_INTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xANTIGUEDAD & "'")
            If xDSTIPOS_INTEGRACION.Length > 0 Then
                xDIAS_AGUINALDO = xDSTIPOS_INTEGRACION(0).Item("dias_aguinaldo")
                xMONTO = xDIAS_AGUINALDO / 365 * (xCONCEPTOS("DVIG").Total + xCONCEPTOS("DVAC").Total + xCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            xCONCEPTOS("AGUI").Total = xMONTO
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same approach with dias_vacaciones in place of bonus days. For example, 12/365 × 15
    ''' counted days × 300 ≈ 147.95 goes to PVAC, and 0 is written when no row matches.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS
        Try
            Dim xANTIGUEDAD As Integer
            Dim xDIAS_VACACIONES As Integer
            Dim xMONTO As Double
            Dim xDSTIPOS_INTEGRACION As DataRow()
            xCONCEPTOS = mCONCEPTOS
            xANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            xDSTIPOS_INTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xANTIGUEDAD & "'")
            If xDSTIPOS_INTEGRACION.Length > 0 Then
                xDIAS_VACACIONES = xDSTIPOS_INTEGRACION(0).Item("dias_vacaciones")
                xMONTO = xDIAS_VACACIONES / 365 * (xCONCEPTOS("DVIG").Total + xCONCEPTOS("DVAC").Total + xCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            xCONCEPTOS("PVAC").Total = xMONTO
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Multiplies the vacation provision by porcentaje_prima/100. For example, 12/365 × 15 × 300 ×
    ''' 25% ≈ 36.99. Both values come from the same table row.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS
        Try
            Dim xANTIGUEDAD As Integer
            Dim xDIAS_VACACIONES As Integer
            Dim xPORCENTAJE_PRIMA_VACACIONES As Double
            Dim xMONTO As Double
            Dim xDSTIPOS_INTEGRACION As DataRow()
            xCONCEPTOS = mCONCEPTOS
            xANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            xDSTIPOS_INTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xANTIGUEDAD & "'")
            If xDSTIPOS_INTEGRACION.Length > 0 Then
                xDIAS_VACACIONES = xDSTIPOS_INTEGRACION(0).Item("dias_vacaciones")
                xPORCENTAJE_PRIMA_VACACIONES = xDSTIPOS_INTEGRACION(0).Item("porcentaje_prima")
                xMONTO = xDIAS_VACACIONES / 365 * (xCONCEPTOS("DVIG").Total + xCONCEPTOS("DVAC").Total + xCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (xPORCENTAJE_PRIMA_VACACIONES / 100)
            End If
            xCONCEPTOS("PROPV").Total = xMONTO
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The retirement provision is 2% of the integrated salary times the period days minus
    ''' absences. For example, 400 × 14 × 0.02 = 112. Only DAUS reduces the days.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As TABLAS.CLS_PERIODO, mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            xCONCEPTOS = mCONCEPTOS
            Dim xDIAS_FALTA As Integer = CInt(xCONCEPTOS("DAUS").Total)
            Dim xPROVISION As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - xDIAS_FALTA) * (0.02)
            xCONCEPTOS("SAR").Total = xPROVISION
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits severance concepts 32, 32A and 33 into exempt and taxable parts under one shared cap.
    ''' The cap is the minimum-wage parameter × 90 × rounded seniority. The cap is used up in that
    ''' fixed order: each concept takes the smaller of its own amount and what is left. The results
    ''' go to EX32, EX32A and EX33 and to each concept's Exento and Gravado.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xANTIGUEDAD As Integer
            ' Math.Round with 0 decimals rounds .5 to even, so 2.5 years counts as 2 and 3.5 as 4.
            ' Zero seniority gives a cap of 0.
            xANTIGUEDAD = Math.Round(mTRABAJADOR.Antiguedad, 0)
            Dim xSALARIO_DF As Double
            Dim xMONTO_DE_EXENCION As Double
            xSALARIO_DF = gPARAMS02.SalarioMinimoDf
            xMONTO_DE_EXENCION = xSALARIO_DF * 90 * xANTIGUEDAD
            Dim xMONTO_DE_PAGO As Double = mCONCEPTOS("32").Total _
            + mCONCEPTOS("32A").Total _
            + mCONCEPTOS("33").Total
            Dim xMONTO_DE_PERCEPCION_A_INDEMNIZACION As Double
            Dim xMONTO_DE_PERCEPCION_A_INDEMNIZACION_A As Double
            Dim xMONTO_DE_PERCEPCION_A_PRIMA_ANTIGUEDAD As Double
            xMONTO_DE_PERCEPCION_A_INDEMNIZACION = mCONCEPTOS("32").Total
            xMONTO_DE_PERCEPCION_A_INDEMNIZACION_A = mCONCEPTOS("32A").Total
            xMONTO_DE_PERCEPCION_A_PRIMA_ANTIGUEDAD = mCONCEPTOS("33").Total
            Dim xMONTO_DE_EXENCION_INDEMNIZACION As Double = 0
            Dim xMONTO_DE_EXENCION_INDEMNIZACION_A As Double = 0
            Dim xMONTO_DE_EXENCION_PRIMA_ANTIGUEDAD As Double = 0
            ' A combined payment of zero or less makes every exemption 0, so each Gravado equals
            ' its Total.
            If xMONTO_DE_PAGO > 0 Then
                ' When the whole payment fits under the cap, every concept is fully exempt.
                If xMONTO_DE_PAGO <= xMONTO_DE_EXENCION Then
                    xMONTO_DE_EXENCION_INDEMNIZACION = xMONTO_DE_PERCEPCION_A_INDEMNIZACION
                    xMONTO_DE_EXENCION_INDEMNIZACION_A = xMONTO_DE_PERCEPCION_A_INDEMNIZACION_A
                    xMONTO_DE_EXENCION_PRIMA_ANTIGUEDAD = xMONTO_DE_PERCEPCION_A_PRIMA_ANTIGUEDAD
                Else
                    ' For example, with a cap of 9000 and 32 = 5000, 32A = 3000, 33 = 2000, the
                    ' total of 10000 exceeds the cap. Concept 32 takes 5000, 32A takes 3000, and
                    ' 33 gets the remaining 1000, leaving 1000 of it taxable. If 32 alone reaches
                    ' the cap, the later concepts keep 0 exempt.
                    If xMONTO_DE_PERCEPCION_A_INDEMNIZACION >= xMONTO_DE_EXENCION Then
                        xMONTO_DE_EXENCION_INDEMNIZACION = xMONTO_DE_EXENCION
                    Else
                        xMONTO_DE_EXENCION_INDEMNIZACION = xMONTO_DE_PERCEPCION_A_INDEMNIZACION
                        If xMONTO_DE_PERCEPCION_A_INDEMNIZACION_A >= xMONTO_DE_EXENCION - xMONTO_DE_EXENCION_INDEMNIZACION Then
                            xMONTO_DE_EXENCION_INDEMNIZACION_A = xMONTO_DE_EXENCION - xMONTO_DE_EXENCION_INDEMNIZACION
                        Else
                            xMONTO_DE_EXENCION_INDEMNIZACION_A = xMONTO_DE_PERCEPCION_A_INDEMNIZACION_A
                            If xMONTO_DE_PERCEPCION_A_PRIMA_ANTIGUEDAD >= xMONTO_DE_EXENCION - xMONTO_DE_EXENCION_INDEMNIZACION - xMONTO_DE_EXENCION_INDEMNIZACION_A Then
                                xMONTO_DE_EXENCION_PRIMA_ANTIGUEDAD = xMONTO_DE_EXENCION - xMONTO_DE_EXENCION_INDEMNIZACION - xMONTO_DE_EXENCION_INDEMNIZACION_A
                            Else
                                xMONTO_DE_EXENCION_PRIMA_ANTIGUEDAD = xMONTO_DE_PERCEPCION_A_PRIMA_ANTIGUEDAD
                            End If
                        End If
                    End If
                End If
            Else
                xMONTO_DE_EXENCION_INDEMNIZACION = 0
                xMONTO_DE_EXENCION_INDEMNIZACION_A = 0
                xMONTO_DE_EXENCION_PRIMA_ANTIGUEDAD = 0
            End If
            mCONCEPTOS("EX32").Total = xMONTO_DE_EXENCION_INDEMNIZACION
            mCONCEPTOS("EX32A").Total = xMONTO_DE_EXENCION_INDEMNIZACION_A
            mCONCEPTOS("EX33").Total = xMONTO_DE_EXENCION_PRIMA_ANTIGUEDAD
            mCONCEPTOS("32").Exento = xMONTO_DE_EXENCION_INDEMNIZACION
            mCONCEPTOS("32A").Exento = xMONTO_DE_EXENCION_INDEMNIZACION_A
            mCONCEPTOS("33").Exento = xMONTO_DE_EXENCION_PRIMA_ANTIGUEDAD
            ' The taxable part is whatever remains of each Total after its exempt share.
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Both sums are reset to 0 first, so recalculating does not accumulate. PERC adds type "P"
    ''' concepts flagged Totaliza, and NOGR adds type "P" concepts of class AJUSTE whether or not
    ''' they are flagged. Every other calculation must have run before this so the Totals are final.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each xCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If xCONCEPTO.TipoConcepto.Trim = "P" And xCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total = mCONCEPTOS("PERC").Total + xCONCEPTO.Total
                End If
                If xCONCEPTO.TipoConcepto.Trim = "P" And xCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total = mCONCEPTOS("NOGR").Total + xCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DEDU is reset and then adds every type "D" concept flagged Totaliza, in the same way as
    ''' PERC.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each xCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If xCONCEPTO.TipoConcepto.Trim = "D" And xCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total = mCONCEPTOS("DEDU").Total + xCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only workers paid by TARJETA or CHEQUE, trimmed and compared case-insensitively, get CHEQ =
    ''' PERC - DEDU. Other payment types leave CHEQ unchanged. PERC and DEDU must already be
    ''' computed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As TABLAS.CLS_PERIODO, ByVal mCONCEPTOS As TABLAS.CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                xCONCEPTOS = mCONCEPTOS
                xCONCEPTOS("CHEQ").Total = xCONCEPTOS("PERC").Total - xCONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

End Class
