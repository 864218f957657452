' Computes special payroll concepts for one worker and period. Each method writes its result into
' the Total of a keyed entry in the shared concept collection and returns no value. Day counts
' come first: DVIG from worked days minus DVAC and DPXP, then DAUS, DPE, DDESC and DINCAP. The
' provisions then read those totals: the IMSS provision uses DAUS and DINCAP, and the aguinaldo,
' vacation and premium provisions use DVIG, DVAC and DPEND. PERC and DEDU then sum the flagged
' perception and deduction concepts, and CHEQ, CHEQ1 and TOTA derive net pay from those sums, so
' callers must keep that order. Every method catches its own exceptions and shows a message box,
' so later concepts still run on whatever totals were already set.
#Region "IMPORTS"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.CLS_PERIODO
Imports LORVAVEX.CLS_TRABAJADORc
Imports LORVAVEX.MOD_TABLAS
Imports LORVAVEX.CLS_CONCEPTO
Imports LORVAVEX.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.CLS_TIEMPoEXTRA
Imports LORVAVEX.CLS_TIEMPoEXTRA_COLLECTION
Imports LORVAVEX.CLS_SALDO
Imports LORVAVEX.CLS_SALDOS_COLLECTION
Imports LORVAVEX.CLS_SALDOS_RESULTADOS
Imports LORVAVEX.CLS_FECHAS
Imports LORVAVEX.CLS_ESTADO_TRABAJADOR
Imports LORVAVEX.CLS_FECHAS_COLLECTION
Imports LORVAVEX.CLS_ESTADO_TRABAJADOR_COLLECTION
Imports LORVAVEX.CLS_TIME_SPAN
Imports System.Math

#End Region

Partial Public Class CLS_WELNOMEX
    Implements I_FORMULARIO

#Region "CALCULOS ESPECIALES CONCEPTOS"


    ''' <summary>
    ''' Sets the DVIG total to the worker's effective worked days for the period. The result is
    ''' either a manually captured value or the worked days less vacation (DVAC) and DPXP days,
    ''' never below zero.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim ldblDIASPERIODO As Integer
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ldblTEMP As Integer
        Dim ldblDIAS_PERIODO As Integer
        Dim ldblDIAS_TRABAJADOR As Integer
        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            ' A non-zero Cap1 or a Capturado flag means the value was entered by hand. It then
            ' wins over any calculation, and a captured zero is kept as zero.
            If ((lCONCEPTOS("DVIG").Cap1 <> 0) Or (lCONCEPTOS("DVIG").Capturado = True)) Then
                lCONCEPTOS("DVIG").Total = lCONCEPTOS("DVIG").Cap1
            Else
                ' Whichever branch runs, DVIG becomes DiasTrabajados minus the DVAC and DPXP
                ' totals. Those two concepts must therefore already hold their totals for this
                ' period when this method is called.
                If gPARAMS02.PagoConfianza = True Then
                    ldblDIAS_PERIODO = Date.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
                    If (lTRABAJADOR.TipoTrabajador.Trim <> "SA") And (lPERIODO.IsMesFin = True) Then
                        ldblDIAS_TRABAJADOR = lTRABAJADOR.DiasTrabajados
                        lCONCEPTOS("DVIG").Total = ldblDIAS_TRABAJADOR - lCONCEPTOS("DVAC").Total - lCONCEPTOS("DPXP").Total
                    Else
                        lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total - lCONCEPTOS("DPXP").Total
                    End If
                Else
                    lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total - lCONCEPTOS("DPXP").Total
                End If
            End If
            ' The subtraction can go negative: 15 worked days with 10 vacation days and 8 DPXP
            ' days gives -3. That result is clamped to 0 here.
            If lCONCEPTOS("DVIG").Total < 0 Then
                lCONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            ' The error is only shown to the user, not rethrown, so DVIG keeps whatever total it
            ' had when the exception occurred.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS to the worker's absence days unless a value was captured by hand. DAUS is later
    ''' subtracted from the period days in the IMSS, INFONAVIT and SAR provisions.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            ' Same capture override as DVIG: a non-zero Cap1 or the Capturado flag replaces the
            ' worker's own absence count.
            If ((lCONCEPTOS("DAUS").Cap1 <> 0) Or (lCONCEPTOS("DAUS").Capturado = True)) Then
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DAUS").Cap1
            Else
                lCONCEPTOS("DAUS").Total = lTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's absence rows of type PE dated within the period and stores that count as
    ''' the DPE total. Each matching row counts as one day.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dtTEMP As DataTable
        Dim drTEMP() As DataRow
        Dim lstrFILTRO As String
        Dim ldblTEMP As Integer
        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO

            System.Diagnostics.Debug.WriteLine("FechaInicial : " & lPERIODO.FechaInicial & "   FechaFinal : " & lPERIODO.FechaFinal)

            ' When the worker has no absence table, the count stays at its default of 0 and DPE is
            ' still written as 0.
            dtTEMP = lTRABAJADOR.GetAusentismos
            If dtTEMP Is Nothing = False Then

                ' DataTable filter syntax wraps dates in # signs. Both bounds use >= and <=, so
                ' absences on the first and last day of the period are counted.
                lstrFILTRO = "(fecha_ausentismo>=#" &
                                Format(lPERIODO.FechaInicial, "MM/dd/yyyy") &
                                "#) AND (fecha_ausentismo<=#" &
                                Format(lPERIODO.FechaFinal, "MM/dd/yyyy") &
                                "#) AND (tipo_ausentismo IN ('PE'))"
                drTEMP = dtTEMP.Select(lstrFILTRO)

                ldblTEMP = drTEMP.Length
            End If
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & lPERIODO.FechaInicial & "   FechaFinal : " & lPERIODO.FechaFinal & "  total: " & ldblTEMP)
            lCONCEPTOS("DPE").Total = ldblTEMP


        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's rest days straight into DDESC. Unlike the other day concepts, it has no
    ''' manual-capture override.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lCONCEPTOS = mCONCEPTOS
            lCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the DINCAP disability days from the capture or from the worker's record. Its total then
    ''' feeds the IMSS provision, which subtracts it from the period days.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            lCONCEPTOS = mCONCEPTOS
            If ((lCONCEPTOS("DINCAP").Cap1 <> 0) Or (lCONCEPTOS("DINCAP").Capturado = True)) Then
                lCONCEPTOS("DINCAP").Total = lCONCEPTOS("DINCAP").Cap1
                ' Only in the captured case are the disability days also taken off DVIG. This
                ' requires DVIG to have been computed first; a captured 3 on a DVIG of 12 leaves
                ' DVIG at 9.
                lCONCEPTOS("DVIG").Total -= lCONCEPTOS("DINCAP").Cap1
            Else
                lCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the employer IMSS provision from eight parts. Each part is a rate percentage applied
    ''' to the minimum wage or the integrated daily wage, times the period days less disability days
    ''' and, for some parts, absence days. The two variable parts are also stored separately in
    ''' PROIV and PROCV.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lPERIODO As CLS_PERIODO
        Dim ldblMONTO_GASTO_MEDICO As Double
        Dim ldblMONTO_INVALIDEZ As Double
        Dim ldblMONTO_GUARDERIAS As Double
        Dim ldblMONTO_RETIRO As Double
        Dim ldblMONTO_CESANTIA As Double
        Dim ldblMONTO_PRESTACIONES As Double
        Dim ldblMONTO_RIESGO_TRABAJO As Double

        Dim lintDIAS_AUSENTISMO As Integer
        Dim lintDIAS_INCAPACIDAD As Integer

        Dim ldblCUOTA_FIJA_PATRONAL As Double
        Dim ldblCUOTA_PROPORCIONAL_PATRONAL As Double
        Dim ldblCUOTA_PROPORCIONAL_OBRERA As Double
        Dim ldblPRESTACIONES_DESA_PATRON As Double
        Dim ldblCESANTIAS_OBRERA As Double
        Dim ldblCESANTIAS_PATRONAL As Double
        Dim ldblRIESGO_TRABAJO_PATRON As Double
        Dim ldblRETIRO_PATRONAL As Double
        Dim ldblIV_PATRONAL As Double
        Dim ldblGUARDERIAS_PATRONAL As Double
        Dim drTEMP() As DataRow
        Dim ldblSMDF As Double
        Dim ldblTOPE_1y5_SMDF As Double
        Dim ldblTOPE_3_SMDF As Double
        Dim ldblIV_PATRONAL_S As Double

        Dim ldblAPINF As Double
        Dim ldblCUOTA_VARIABLE_PATRONAL As Double
        Dim ldblRETIRO_VARIABLE_PATRONAL As Double
        Dim ldblCESANTIAS_VARIABLE_OBRERA As Double
        Dim ldblCESANTIAS_VARIABLE_PATRONAL As Double
        Dim ldblCUOTA_INFONAVIT As Double
        Try


            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            ' Two wage thresholds are derived from the minimum wage: one at 25 times and one at 3
            ' times. They select the capped branches and the excess base below.
            ldblSMDF = gPARAMS02.SalarioMinimoDf
            ldblTOPE_3_SMDF = ldblSMDF * 25
            ldblTOPE_1y5_SMDF = ldblSMDF * 3

            ' Rates come from the newest row dated on or before the period's start date. If no
            ' row matches, every rate stays 0 and so does every amount.
            drTEMP = dbPORCIMSS.Select("FECHA<=#" & lPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If drTEMP.Length > 0 Then
                With drTEMP(0)
                    ldblCUOTA_FIJA_PATRONAL = .Item("cfp")
                    ldblCUOTA_PROPORCIONAL_PATRONAL = .Item("cpp")
                    ldblPRESTACIONES_DESA_PATRON = .Item("pdp")
                    ldblCESANTIAS_PATRONAL = .Item("crpp")
                    ldblIV_PATRONAL = .Item("ivp")
                    ldblGUARDERIAS_PATRONAL = .Item("guard")

                    ldblIV_PATRONAL_S = .Item("ivst")

                    ' Only these three rate columns tolerate DBNull and fall back to 0. A null in
                    ' any other column fails the conversion and ends in the catch, so no IMSS
                    ' concept is written.
                    ldblRETIRO_PATRONAL = IIf(IsDBNull(.Item("retiro")) = False, .Item("retiro"), 0)
                    ldblCUOTA_VARIABLE_PATRONAL = IIf(IsDBNull(.Item("cvp")) = False, .Item("cvp"), 0)
                    ldblAPINF = IIf(IsDBNull(.Item("APINF")) = False, .Item("APINF"), 0)
                End With
            End If

            ' DAUS and DINCAP must already be set for this period, since their totals reduce the
            ' days every part is charged on.
            lintDIAS_AUSENTISMO = lCONCEPTOS("DAUS").Total
            lintDIAS_INCAPACIDAD = lCONCEPTOS("DINCAP").Total


            ' The work-risk rate comes from the first employer-registration row found for the
            ' worker's key. A worker with no row gets a rate of 0, so the risk part adds nothing.
            drTEMP = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If drTEMP.Length > 0 Then
                With drTEMP(0)
                    ldblRIESGO_TRABAJO_PATRON = .Item("RIESGO_TRABAJO")
                End With
            Else
                ldblRIESGO_TRABAJO_PATRON = 0
            End If

            '1.- CUOTA FIJA PATRONAL por incapacidades
            ldblMONTO_GASTO_MEDICO = (ldblSMDF * (lPERIODO.Dias - lintDIAS_INCAPACIDAD)) *
                                    (ldblCUOTA_FIJA_PATRONAL / 100)

            '2.- CUOTA PROPORCIONAL PATRONAL GASTO MEDICO 1-5 SMDF
            If mTRABAJADOR.SueldoIntegrado > ldblTOPE_1y5_SMDF Then

                ' Only the wage above 3 times the minimum wage is charged. With a minimum wage of
                ' 100, an integrated wage of 400, 15 period days, 2 disability days and a cpp rate
                ' of 1.1, this gives (400-300)*13*0.011 = 14.3.
                ldblMONTO_INVALIDEZ = (mTRABAJADOR.SueldoIntegrado - ldblTOPE_1y5_SMDF) * (lPERIODO.Dias - lintDIAS_INCAPACIDAD) * (ldblCUOTA_PROPORCIONAL_PATRONAL / 100)
            Else
                ldblMONTO_INVALIDEZ = 0
            End If

            '3.- PRESTACIONES EN DINERO -> PATRON
            ldblMONTO_PRESTACIONES = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - lintDIAS_INCAPACIDAD) * (ldblPRESTACIONES_DESA_PATRON / 100)

            '4.- Guarderias y Prestaciones y Sociales
            ldblMONTO_GUARDERIAS = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - lintDIAS_INCAPACIDAD) * (ldblCESANTIAS_PATRONAL / 100)

            '5.- Monto Riesgo de trabajo
            ldblMONTO_RIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - (lintDIAS_INCAPACIDAD + lintDIAS_AUSENTISMO)) * (ldblRIESGO_TRABAJO_PATRON / 100)

            '6.- Monto Invalidez y Vida
            If mTRABAJADOR.SueldoIntegrado >= ldblTOPE_3_SMDF Then
                ' At or above the 25-times threshold, the base is the minimum wage times the ivst
                ' factor rather than the worker's own integrated wage, which caps the amount for
                ' high salaries.
                ldblMONTO_CESANTIA = ldblSMDF * ldblIV_PATRONAL_S * (lPERIODO.Dias - (lintDIAS_INCAPACIDAD + lintDIAS_AUSENTISMO)) * (ldblIV_PATRONAL / 100)
            Else
                ldblMONTO_CESANTIA = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - (lintDIAS_INCAPACIDAD + lintDIAS_AUSENTISMO)) * (ldblIV_PATRONAL / 100)
            End If

            '7.- IMSS RETIRO
            ldblRETIRO_PATRONAL = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - (lintDIAS_INCAPACIDAD + lintDIAS_AUSENTISMO)) * (ldblGUARDERIAS_PATRONAL / 100)

            '8.- IMSS FAR
            If mTRABAJADOR.SueldoIntegrado >= ldblTOPE_3_SMDF Then
                ldblCUOTA_VARIABLE_PATRONAL = ldblSMDF * ldblIV_PATRONAL_S * (lPERIODO.Dias - (lintDIAS_INCAPACIDAD + lintDIAS_AUSENTISMO)) * (ldblCUOTA_VARIABLE_PATRONAL / 100)
                ldblAPINF = ldblSMDF * ldblIV_PATRONAL_S * (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total) * (ldblAPINF / 100)
            Else
                ldblCUOTA_VARIABLE_PATRONAL = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - (lintDIAS_INCAPACIDAD + lintDIAS_AUSENTISMO)) * (ldblCUOTA_VARIABLE_PATRONAL / 100)
                ldblAPINF = mTRABAJADOR.SueldoIntegrado * (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total) * (ldblAPINF / 100)
            End If

            'IMSS PATRON
            lCONCEPTOS("PROIV").Total = ldblMONTO_CESANTIA
            ' PROIV and PROCV receive only the invalidity and variable parts. PIMSP below receives
            ' the sum of all eight parts, the retiro part computed in step 7 included.
            lCONCEPTOS("PROCV").Total = ldblCUOTA_VARIABLE_PATRONAL
            lCONCEPTOS("PIMSP").Total = ldblMONTO_GASTO_MEDICO + ldblMONTO_INVALIDEZ + ldblMONTO_PRESTACIONES + ldblMONTO_GUARDERIAS + ldblMONTO_RIESGO_TRABAJO + ldblMONTO_CESANTIA + ldblRETIRO_PATRONAL + ldblCUOTA_VARIABLE_PATRONAL
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the INFONAVIT provision to the integrated wage times the period days less absence days,
    ''' times 0.05. For example, 400*(15-1)*0.05 = 280. Disability days are not subtracted here.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lintAUSENTISMO As Integer
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS

            lintAUSENTISMO = lCONCEPTOS("DAUS").Total

            lCONCEPTOS("PINFP").Total = lTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - lintAUSENTISMO) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the aguinaldo provision for the days counted in this period. The annual aguinaldo
    ''' days for the worker's type and seniority are prorated over 365 and applied to the daily
    ''' wage.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lintANTIGUEDAD As Integer
        Dim lintDIAS_AGUINALDO As Integer
        Dim ldblAGUINALDO As Double
        Dim lDRS() As DataRow
        Try

            lCONCEPTOS = mCONCEPTOS

            ' Seniority is the full years served up to the period end, plus one. Hired on 31
            ' December with a period ending 1 January gives 0 + 1 = 1.
            lintANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The lookup matches the trimmed worker type and the seniority value. With no matching
            ' row, the amount stays 0 and PROAG is still written as 0.
            lDRS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lintANTIGUEDAD & "'")
            If lDRS.Length > 0 Then
                lintDIAS_AGUINALDO = lDRS(0).Item("dias_aguinaldo")
                ' VB's / operator divides in floating point, so 15/365 is not truncated to zero.
                ' With 15 aguinaldo days, DVIG+DVAC+DPEND of 15 and a daily wage of 300:
                ' 15/365*15*300 ≈ 184.93.
                ldblAGUINALDO = (lintDIAS_AGUINALDO / 365) * (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS("PROAG").Total = ldblAGUINALDO


        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Performs the same seniority lookup and proration as the PROAG provision but stores the
    ''' result in AGUI, so both concepts end up with the same amount.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lintANTIGUEDAD As Integer
        Dim lintDIAS_AGUINALDO As Integer
        Dim ldblAGUINALDO As Double
        Dim lDRS() As DataRow
        Try

            lCONCEPTOS = mCONCEPTOS

            lintANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            lDRS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lintANTIGUEDAD & "'")
            If lDRS.Length > 0 Then
                lintDIAS_AGUINALDO = lDRS(0).Item("dias_aguinaldo")
                ldblAGUINALDO = (lintDIAS_AGUINALDO / 365) * (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS("AGUI").Total = ldblAGUINALDO


        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accrues vacation pay the same way as the aguinaldo provision but uses the table's
    ''' dias_vacaciones column. The result is written to PVAC, or 0 when no row matches.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lintANTIGUEDAD As Integer
        Dim lintDIAS_VACACIONES As Integer
        Dim ldblVACACIONES As Double
        Dim lDRS() As DataRow
        Try

            lCONCEPTOS = mCONCEPTOS

            lintANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            lDRS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lintANTIGUEDAD & "'")
            If lDRS.Length > 0 Then
                lintDIAS_VACACIONES = lDRS(0).Item("dias_vacaciones")
                ldblVACACIONES = (lintDIAS_VACACIONES / 365) * (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS("PVAC").Total = ldblVACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accrues the vacation premium: the prorated vacation pay multiplied by the table's premium
    ''' percentage, which is read from the same row as the vacation days.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lintANTIGUEDAD As Integer
        Dim lintDIAS_VACACIONES As Integer
        Dim ldblPORC_PRIMA_VACACIONES As Double
        Dim ldblPRIMA_VACACIONES As Double
        Dim lDRS() As DataRow
        Try

            lCONCEPTOS = mCONCEPTOS

            lintANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            lDRS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lintANTIGUEDAD & "'")
            If lDRS.Length > 0 Then
                lintDIAS_VACACIONES = lDRS(0).Item("dias_vacaciones")
                ldblPORC_PRIMA_VACACIONES = lDRS(0).Item("porcentaje_prima")
                ' With 12 vacation days, 15 counted days, a daily wage of 300 and a 25 percent
                ' premium: 12/365*15*300*0.25 ≈ 36.99.
                ldblPRIMA_VACACIONES = (lintDIAS_VACACIONES / 365) * (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (ldblPORC_PRIMA_VACACIONES / 100)
            End If

            lCONCEPTOS("PROPV").Total = ldblPRIMA_VACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the SAR provision to the integrated wage times the period days less absence days, times
    ''' 0.02. For example, 400*(15-1)*0.02 = 112.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lintAUSENTISMO As Integer
        Dim lintANTIGUEDAD As Integer
        Dim ldblSALDO As Double
        Dim lDRS() As DataRow
        Try

            lCONCEPTOS = mCONCEPTOS

            lintAUSENTISMO = lCONCEPTOS("DAUS").Total
            ldblSALDO = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - lintAUSENTISMO) * 0.02

            lCONCEPTOS("SAR").Total = ldblSALDO
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Recomputes PERC as the sum of every concept whose trimmed type is P and whose Totaliza flag
    ''' is set. It must run after all perception concepts have their final totals.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lobjCONCEPTO As CLS_CONCEPTO
        Try
            ' Resetting to 0 first makes repeated calls idempotent instead of adding onto the
            ' previous run's sum.
            mCONCEPTOS("PERC").Total = 0

            For Each lobjCONCEPTO In mCONCEPTOS
                If (lobjCONCEPTO.TipoConcepto.Trim = "P") And (lobjCONCEPTO.Totaliza) Then
                    mCONCEPTOS("PERC").Total += lobjCONCEPTO.Total
                End If
            Next lobjCONCEPTO

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Recomputes DEDU the same way from concepts of type D that are flagged to totalize. CHEQ and
    ''' TOTA read it, so it must run before them.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lobjCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0

            For Each lobjCONCEPTO In mCONCEPTOS
                If (lobjCONCEPTO.TipoConcepto.Trim = "D") And (lobjCONCEPTO.Totaliza) Then
                    mCONCEPTOS("DEDU").Total += lobjCONCEPTO.Total
                End If
            Next lobjCONCEPTO

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque payment, CHEQ becomes perceptions minus deductions. The payment type is
    ''' compared trimmed and uppercased; for any other type, CHEQ is left untouched.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                lCONCEPTOS = mCONCEPTOS
                lCONCEPTOS("CHEQ").Total = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque payment, CHEQ1 subtracts only concepts 51, 59, 65 and REDO from PERC
    ''' instead of the full DEDU total. All four keys must exist in the collection.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                lCONCEPTOS = mCONCEPTOS
                lCONCEPTOS("CHEQ1").Total = lCONCEPTOS("PERC").Total - (lCONCEPTOS("51").Total + lCONCEPTOS("59").Total + lCONCEPTOS("65").Total + lCONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash payment only, TOTA becomes perceptions minus deductions. This mirrors CHEQ, so
    ''' exactly one of TOTA or CHEQ is set for a worker with one of these three payment types.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                lCONCEPTOS = mCONCEPTOS
                lCONCEPTOS("TOTA").Total = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
