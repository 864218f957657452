' Payroll formulas for one worker and one period: each method reads the worker, the period and the
' shared concept collection and writes its result into the Total of named concepts rather than
' returning it. Several methods read totals that others write, so the results are only right if
' DAUS, DINCAP, DVIG, DVAC and DPEND are set before the provisions, and PERC and DEDU before CHEQ,
' CHEQ1 and TOTA. Lookups run DataTable.Select filter strings over loaded tables of absences, IMSS
' rates, employer registrations and integration factors. Any exception is caught and shown in a
' message box, leaving the totals already written in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_WELDETEC
        Implements I_FORMULARIO

        ''' <summary>
        ''' Absence days are the sum of two helper counts for the cut-off range plus one day per
        ''' matching row of gdtFALTAS. The function declares no return type and has no Return, so
        ''' callers only see its effect on mCONCEPTOS.
        ''' </summary>
        Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vCONCEPTOS = mCONCEPTOS
                Dim vEMPL = mTRABAJADOR
                Dim vPER = mPERIODO

                'faltas del trabajador
                'aqui hay que tomar en cuenta la tabla FALTAS
                Dim vFALTASPJSA As Double = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                Dim vFALTASDES As Double = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                ' Matches this worker's rows of tipo 'O' whose fha194 lies in the cut-off range,
                ' both ends included; each matching row counts as one day in vFALTASLET.
                Dim vSQL As String = "(cve146='" & vEMPL.Clave & "') and " & _
                                                   "(fha194>='" & Format(vPER.FechaCorteInicial, "dd/MM/yyyy") & "' and " & _
                                                   "fha194<='" & Format(vPER.FechaCorteFinal, "dd/MM/yyyy") & "') and " & _
                                                   "(tipo='O')"
                Dim vFILTER As DataRow() = gdtFALTAS.Select(vSQL)
                Dim vFALTASLET As Integer
                vFALTASLET = vFILTER.Length

                ' With at least one PJSA absence, a proportional share is moved from DVIG into
                ' DAUS. For example, PJSA 3, DES 1 and LET 2 give 3 * 0.1666 = 0.4998, so DVIG
                ' drops by 0.4998 and DAUS = 1 + 3 + 0.4998 + 2 = 6.4998.
                If vFALTASPJSA >= 1 Then
                    Dim VDIASVIGPJSA As Double  'dias de vigencia proporcional el cual se pierde
                    VDIASVIGPJSA = (vFALTASPJSA * 0.1666)
                    ' DVIG is decremented, not recomputed, so running this method twice for the
                    ' same worker subtracts the share twice.
                    vCONCEPTOS.Item("DVIG").Total -= VDIASVIGPJSA
                    vCONCEPTOS.Item("DAUS").Total = vFALTASDES + vFALTASPJSA + VDIASVIGPJSA + vFALTASLET
                Else
                    vCONCEPTOS.Item("DAUS").Total = vFALTASDES + vFALTASPJSA + vFALTASLET
                End If

            Catch ex As Exception
                MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Copies the worker's rest days into DDESC without any period adjustment.
        ''' </summary>
        Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim vCONCEPTOS = mCONCEPTOS
                vCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

            Catch ex As Exception
                MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
            End Try
        End Function
        Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


            Try
                Dim vCONCEPTOS = mCONCEPTOS

                ' A captured value wins when Cap1 is nonzero or the capture flag is set, even if
                ' Cap1 is 0; only then is DVIG reduced by it. Otherwise the worker's own
                ' DiasIncapacidad is used and DVIG is left alone.
                If vCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or vCONCEPTOS.Item("DINCAP").Capturado = True Then
                    vCONCEPTOS.Item("DINCAP").Total = vCONCEPTOS.Item("DINCAP").Cap1
                    vCONCEPTOS.Item("DVIG").Total -= vCONCEPTOS.Item("DINCAP").Cap1
                Else
                    vCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If

            Catch ex As Exception
                MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' IMSS employer provision: loads the rate row, then computes each component from the
        ''' integrated salary or the minimum wage, scaled by paid days. It reads DAUS, DINCAP, DVIG,
        ''' DVAC and DPEND, so those must already be computed, and it writes PROIV, PROCV and PIMSP.
        ''' </summary>
        Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim vPER = mPERIODO
                Dim vCONCEPTOS = mCONCEPTOS
                Dim VTCAMB As Double = LORVAVEX.ZALBENO.gPARAMS02.SalarioMinimoDf
                ' Caps as multiples of the minimum wage. For example, a SalarioMinimoDf of 100
                ' gives 2500 for the 25x cap and 300 for the 3x cap.
                Dim topeSALMINDF25 As Double = VTCAMB * 25
                Dim topeSALMINDF3 As Double = VTCAMB * 3

                ' The rate row used is the latest one dated on or before the period's start. If
                ' no row matches, every rate stays 0 and the provision comes out as 0.
                Dim vSQL As String = "FECHA<=#" & vPER.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"
                Dim vROWS() As DataRow = dbPORCIMSS.Select(vSQL, "FECHA DESC")

                Dim PORCCFP As Double   'cuota fija patronal
                Dim CFP As Double   'cuota fija patronal calculada

                Dim PORCCPP As Double   'cuota patronal patronal
                Dim CPP As Double   'cuota patronal patronal calculada

                Dim PORCPDP As Double   'porcentaje de prestaciones en dinero patronal 
                Dim PDP As Double   'porcentaje de prestaciones en dinero patronal calculada

                Dim PORCCRPP As Double  'porcentaje del cRPP 
                Dim CRPP As Double  'porcentaje del cRPP calculada

                Dim PORCIVP As Double   'porcentaje de invalidez y vida patronal 
                Dim IVP As Double   'porcentaje de invalidez y vida patronal calculada

                Dim PORCGUARD As Double   'porcentaje de guarderia 
                Dim PORCGUARDCURSO As Double   'porcentaje de guarderia en el curso de vida  
                Dim GUARD As Double   'porcentaje de guarderia calculada

                Dim PORCSST As Double   'porcentaje de riesgo de trabajo
                Dim SST As Double   'porcentaje de riesgo de trabajo calculada

                Dim CVP As Double   'porcentaje de cesantia y vejez patronal 
                Dim CVPC As Double   'cesantia y vejez patronal calculada

                Dim PORCRETIRO As Double  'porcentaje de retiro 

                Dim APINF As Double   'aportacion patronal infonavit 
                Dim PORCIVST As Double = 0

                If vROWS.Length > 0 Then
                    Dim vROW As DataRow = vROWS(0)
                    PORCCFP = CDbl(vROW.Item("cfp"))
                    PORCCPP = CDbl(vROW.Item("cpp"))
                    PORCPDP = CDbl(vROW.Item("pdp"))
                    PORCCRPP = CDbl(vROW.Item("crpp"))
                    PORCIVP = CDbl(vROW.Item("ivp"))
                    PORCGUARD = CDbl(vROW.Item("guard"))
                    PORCIVST = CDbl(vROW.Item("ivst"))
                    ' Only retiro, cvp and APINF fall back to 0 on DBNull; a null in any earlier
                    ' column makes CDbl throw, which ends the method in the Catch with no totals
                    ' written.
                    PORCRETIRO = CDbl(IIf(Not IsDBNull(vROW.Item("retiro")), vROW.Item("retiro"), 0))
                    CVP = CDbl(IIf(Not IsDBNull(vROW.Item("cvp")), vROW.Item("cvp"), 0))
                    APINF = CDbl(IIf(Not IsDBNull(vROW.Item("APINF")), vROW.Item("APINF"), 0))
                End If

                ' Assigning the fractional DAUS to an Integer rounds it to the nearest whole
                ' number, with halves going to the even neighbor. For example, 6.4998 becomes 6
                ' and 2.5 becomes 2.
                Dim vDAUSFALTASPJSA As Integer = vCONCEPTOS.Item("DAUS").Total
                Dim vDINCAP As Integer = vCONCEPTOS.Item("DINCAP").Total
                Dim vPORCENTAJESST As Double

                'SE CONSULTA EL REGISTRO PATRONAL
                vSQL = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
                ' The first registration row for the worker supplies the work-risk percentage;
                ' with no row it is 0, and SST comes out as 0.
                vROWS = gdtREgPATRONALES.Select(vSQL)
                If vROWS.Length > 0 Then
                    Dim vROW As DataRow = vROWS(0)
                    vPORCENTAJESST = vROW.Item("RIESGO_TRABAJO")

                Else
                    vPORCENTAJESST = 0
                End If

                ' The fixed quota is based on the minimum wage rather than the salary, and only
                ' incapacity days are excluded. For example, VTCAMB 100, Dias 15, DINCAP 2 and a
                ' rate of 20 give 100 * 13 * 0.20 = 260.
                CFP = VTCAMB * (vPER.Dias - vDINCAP) * (PORCCFP / 100)

                ' Only the part of the integrated salary above the 3x cap is charged. For example,
                ' a salary of 500 with a cap of 300 charges 200 per day over the 13 paid days.
                If mTRABAJADOR.SueldoIntegrado > topeSALMINDF3 Then
                    CPP = (mTRABAJADOR.SueldoIntegrado - topeSALMINDF3) * (vPER.Dias - vDINCAP) * (PORCCPP / 100)
                Else
                    CPP = 0
                End If

                ' PDP and CVPC exclude only incapacity days, while SST, IVP, GUARD and CVP below
                ' also exclude absence days.
                PDP = mTRABAJADOR.SueldoIntegrado * (vPER.Dias - vDINCAP) * (PORCPDP / 100)
                CVPC = mTRABAJADOR.SueldoIntegrado * (vPER.Dias - vDINCAP) * (PORCCRPP / 100)
                SST = mTRABAJADOR.SueldoIntegrado * (vPER.Dias - (vDINCAP + vDAUSFALTASPJSA)) * (vPORCENTAJESST / 100)

                ' At or above the 25x cap, the daily base switches from the salary to VTCAMB *
                ' PORCIVST. If no rate row was found, PORCIVST is 0, so IVP is 0 in that branch.
                If mTRABAJADOR.SueldoIntegrado >= topeSALMINDF25 Then
                    IVP = VTCAMB * PORCIVST * (vPER.Dias - (vDINCAP + vDAUSFALTASPJSA)) * (PORCIVP / 100)
                Else
                    'NO ESTA DENTRO DEL RANGO PERMITIDO
                    IVP = mTRABAJADOR.SueldoIntegrado * (vPER.Dias - (vDINCAP + vDAUSFALTASPJSA)) * (PORCIVP / 100)
                End If

                GUARD = mTRABAJADOR.SueldoIntegrado * (vPER.Dias - (vDINCAP + vDAUSFALTASPJSA)) * (PORCGUARD / 100)

                ' CVP holds the rate until this point and is then overwritten with the amount, so
                ' this block must run after the rate is read and before CVP is stored. APINF is
                ' based on DVIG + DVAC + DPEND instead of period days.
                If mTRABAJADOR.SueldoIntegrado >= topeSALMINDF25 Then
                    CVP = VTCAMB * PORCIVST * (vPER.Dias - (vDINCAP + vDAUSFALTASPJSA)) * (CVP / 100)
                    APINF = (VTCAMB * PORCIVST * (vCONCEPTOS.Item("DVIG").Total + vCONCEPTOS.Item("DVAC").Total + vCONCEPTOS.Item("DPEND").Total)) * (APINF / 100)
                Else
                    CVP = mTRABAJADOR.SueldoIntegrado * (vPER.Dias - (vDINCAP + vDAUSFALTASPJSA)) * (CVP / 100)
                    APINF = (mTRABAJADOR.SueldoIntegrado * (vCONCEPTOS.Item("DVIG").Total + vCONCEPTOS.Item("DVAC").Total + vCONCEPTOS.Item("DPEND").Total)) * (APINF / 100)
                End If

                ' IVP and CVP are stored on their own here and are also included in the PIMSP sum
                ' below.
                vCONCEPTOS.Item("PROIV").Total = IVP
                vCONCEPTOS.Item("PROCV").Total = CVP


                ' The IMSS provision is the sum of eight component amounts; PDP and CVPC exclude
                ' only incapacity, the rest also exclude absences.
                vCONCEPTOS.Item("PIMSP").Total = CFP + CPP + PDP + CVPC + SST + IVP + GUARD + CVP
            Catch ex As Exception
                MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' INFONAVIT provision is 5% of the integrated salary over the period days less absence
        ''' days. DAUS is rounded to an Integer first, for example salary 400, 15 days and DAUS 3
        ''' give 400 * 12 * 0.05 = 240.
        ''' </summary>
        Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim vEMPL = mTRABAJADOR
                Dim vCONCEPTOS = mCONCEPTOS

                Dim vDAUSFALTASPJSA As Integer = vCONCEPTOS.Item("DAUS").Total
                vCONCEPTOS.Item("PINFP").Total = vEMPL.SueldoIntegrado * (mPERIODO.Dias - vDAUSFALTASPJSA) * 0.05

            Catch ex As Exception
                MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Aguinaldo provision: the tenure-year row of the worker's integration factor gives the
        ''' aguinaldo days, prorated over 365 and applied to DVIG + DVAC + DPEND at the daily
        ''' salary. For example, 15 days, 14 counted days and a salary of 300 give 15 / 365 * 14 *
        ''' 300 ≈ 172.60.
        ''' </summary>
        Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim vEMPL = mTRABAJADOR
                Dim vCONCEPTOS = mCONCEPTOS
                Dim vANTIG As Integer
                ' Completed years of service plus one. For example, hired in December and a
                ' period ending the next January gives 0 + 1 = 1.
                vANTIG = MOD_FUNCIONES.AniosCumplidos(vEMPL.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim vDIASAGUI As Integer
                Dim vPROAG As Double

                Dim vROWS() As DataRow
                ' Matches the trimmed worker type and the tenure as a quoted value. With no match,
                ' vPROAG stays 0 and PROAG is overwritten with 0, not left unchanged.
                vROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIG & "'")

                If vROWS.Length > 0 Then
                    ' Only the first matching row is used, if several exist.
                    vDIASAGUI = vROWS(0)("dias_aguinaldo")
                    vPROAG = ((vDIASAGUI / 365) * (vCONCEPTOS.Item("DVIG").Total + vCONCEPTOS.Item("DVAC").Total + vCONCEPTOS.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario
                End If

                vCONCEPTOS.Item("PROAG").Total = vPROAG

            Catch ex As Exception
                MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same lookup and formula as PROAG, but the result goes to AGUI, so both concepts end up
        ''' with equal values for the same inputs.
        ''' </summary>
        Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim vCONCEPTOS = mCONCEPTOS

                Dim vANTIG As Integer
                vANTIG = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim vDIASAGUI As Integer
                Dim vPROAG As Double

                Dim vROWS() As DataRow
                vROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIG & "'")

                If vROWS.Length > 0 Then
                    vDIASAGUI = vROWS(0)("dias_aguinaldo")
                    vPROAG = ((vDIASAGUI / 365) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario
                End If

                vCONCEPTOS.Item("AGUI").Total = vPROAG

            Catch ex As Exception
                MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Vacation provision uses dias_vacaciones from the same tenure row, prorated over 365 and
        ''' applied to DVIG + DVAC + DPEND at the daily salary; with no row, PVAC is set to 0.
        ''' </summary>
        Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim vCONCEPTOS = mCONCEPTOS

                Dim vANTIG As Integer
                vANTIG = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim vDIASVAC As Integer
                Dim vPVAC As Double

                Dim vROWS() As DataRow
                vROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIG & "'")

                If vROWS.Length > 0 Then
                    vDIASVAC = vROWS(0)("dias_vacaciones")
                    vPVAC = ((vDIASVAC / 365) * (vCONCEPTOS.Item("DVIG").Total + vCONCEPTOS.Item("DVAC").Total + vCONCEPTOS.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario
                End If

                vCONCEPTOS.Item("PVAC").Total = vPVAC

            Catch ex As Exception
                MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Vacation premium is the vacation provision times porcentaje_prima / 100. For example, 12
        ''' vacation days, 14 counted days, a salary of 300 and 25% give 12 / 365 * 14 * 300 * 0.25
        ''' ≈ 34.52.
        ''' </summary>
        Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim vCONCEPTOS = mCONCEPTOS

                Dim vANTIG As Integer
                vANTIG = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim vDIASVAC As Integer
                Dim vPORCPRIMVAC As Double
                Dim vPROPV As Double

                Dim vROWS() As DataRow
                vROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIG & "'")

                If vROWS.Length > 0 Then
                    vDIASVAC = vROWS(0)("dias_vacaciones")
                    vPORCPRIMVAC = vROWS(0)("porcentaje_prima")
                    vPROPV = ((vDIASVAC / 365) * (vCONCEPTOS.Item("DVIG").Total + vCONCEPTOS.Item("DVAC").Total + vCONCEPTOS.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (vPORCPRIMVAC / 100)
                End If

                vCONCEPTOS.Item("PROPV").Total = vPROPV

            Catch ex As Exception
                MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' SAR provision is 2% of the integrated salary over the period days less DAUS, with DAUS
        ''' rounded to an Integer first. For example, 400, 15 days and DAUS 3 give 400 * 12 * 0.02 =
        ''' 96.
        ''' </summary>
        Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vCONCEPTOS = mCONCEPTOS

                Dim vDAUSFALTASPJSA As Integer = vCONCEPTOS.Item("DAUS").Total             'dias de ausentismo
                Dim vSAR As Double
                vSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vDAUSFALTASPJSA) * 0.02
                vCONCEPTOS.Item("SAR").Total = vSAR

            Catch ex As Exception
                MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' PERC and NOGR are reset to 0 before summing, so reruns do not accumulate. A perception
        ''' that both totals and is of class AJUSTE is added to both sums.
        ''' </summary>
        Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim item As CLS_CONCEPTO
                mCONCEPTOS.Item("PERC").Total = 0
                mCONCEPTOS.Item("NOGR").Total = 0

                For Each item In mCONCEPTOS
                    If item.TipoConcepto.Trim = "P" And item.Totaliza Then
                        mCONCEPTOS.Item("PERC").Total += item.Total
                    End If

                    If item.TipoConcepto.Trim = "P" And item.ClaseCon.Trim = "AJUSTE" Then
                        mCONCEPTOS.Item("NOGR").Total += item.Total
                    End If
                Next

            Catch ex As Exception
                MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' DEDU is reset and then rebuilt from every deduction concept flagged to totalize.
        ''' </summary>
        Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim item As CLS_CONCEPTO
                mCONCEPTOS.Item("DEDU").Total = 0
                For Each item In mCONCEPTOS
                    If item.TipoConcepto.Trim = "D" And item.Totaliza Then
                        mCONCEPTOS.Item("DEDU").Total += item.Total
                    End If
                Next

            Catch ex As Exception
                MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets the net pay for card or check workers. A captured value takes precedence in Cap1,
        ''' Cap2, Cap3 order, and when all three are 0 the last branch sets CHEQ to 0. Other pay
        ''' types leave CHEQ untouched. PERC and DEDU must already be computed.
        ''' </summary>
        Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vCONCEPTOS = mCONCEPTOS
                Dim vEMPL = mTRABAJADOR
                'Creamos la tabla de reursos
                Dim vRecursosTable As New DataTable
                Dim vSqlCmd As SqlCommand = Nothing
                Dim vSqlConn As SqlConnection
                Dim vSqlDa As SqlDataAdapter = Nothing
                Dim vSqlStr As String

                If vCONCEPTOS.Item("CHEQ").Capturado = True Then
                    If vCONCEPTOS.Item("CHEQ").Cap1 <> 0 Then
                        vCONCEPTOS.Item("CHEQ").Total = vCONCEPTOS.Item("CHEQ").Cap1
                    ElseIf vCONCEPTOS.Item("CHEQ").Cap2 <> 0 Then
                        vCONCEPTOS.Item("CHEQ").Total = vCONCEPTOS.Item("CHEQ").Cap2
                    ElseIf vCONCEPTOS.Item("CHEQ").Cap3 <> 0 Then
                        vCONCEPTOS.Item("CHEQ").Total = vCONCEPTOS.Item("CHEQ").Cap3
                    ElseIf vCONCEPTOS.Item("CHEQ").Cap1 = 0 Then
                        vCONCEPTOS.Item("CHEQ").Total = vCONCEPTOS.Item("CHEQ").Cap1
                    End If
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    ' In a PTU period, a lookup in dbENC77 decides whether the net goes to TOTA
                    ' instead of CHEQ; outside PTU it always goes to CHEQ.
                    If mPERIODO.IsPtu = True Then
                        vSqlStr = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @clave) and " & _
                                                   "(T.cve343 = 'NO')"

                        ' The connection is created before the inner Try, so the Finally only
                        ' covers failures from Open onward. Query errors still reach the outer
                        ' Catch after cleanup.
                        vSqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                        Try
                        vSqlConn.Open()
                        vSqlCmd = New System.Data.SqlClient.SqlCommand
                        vSqlCmd.Connection = vSqlConn
                        vSqlCmd.CommandTimeout = 180
                        vSqlCmd.CommandType = CommandType.Text
                        vSqlCmd.CommandText = vSqlStr
                        ' The worker key is passed trimmed as a parameter, and the command may run
                        ' for up to 180 seconds.
                        vSqlCmd.Parameters.AddWithValue("@clave", mTRABAJADOR.Clave.Trim)
                        vSqlDa = New SqlDataAdapter(vSqlCmd)
                        vSqlDa.Fill(vRecursosTable)

                        ' Exactly one matching row routes the net to TOTA. Zero rows or more than
                        ' one row route it to CHEQ.
                        If vRecursosTable.Rows.Count = 1 Then
                            vCONCEPTOS.Item("TOTA").Total = vCONCEPTOS.Item("PERC").Total - vCONCEPTOS.Item("DEDU").Total
                        Else
                            vCONCEPTOS.Item("CHEQ").Total = vCONCEPTOS.Item("PERC").Total - vCONCEPTOS.Item("DEDU").Total
                        End If

                        Finally
                        'cerramos la conexion y el comando
                        vSqlConn.Close()
                        If vSqlCmd IsNot Nothing Then vSqlCmd.Dispose()
                        'cerramos el DataTable 
                        vRecursosTable.Dispose()
                        'cerramos el dataAdautor
                        If vSqlDa IsNot Nothing Then vSqlDa.Dispose()
                        'cerramos el connecction
                        vSqlConn.Dispose()
                        End Try
                    Else
                        vCONCEPTOS.Item("CHEQ").Total = vCONCEPTOS.Item("PERC").Total - vCONCEPTOS.Item("DEDU").Total
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' For card or check workers, CHEQ1 is PERC less the totals of concepts 51, 59, 65 and
        ''' REDO. It ignores DEDU, and other pay types leave CHEQ1 unchanged.
        ''' </summary>
        Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    Dim vCONCEPTOS = mCONCEPTOS
                    vCONCEPTOS.Item("CHEQ1").Total = vCONCEPTOS.Item("PERC").Total - (vCONCEPTOS.Item("51").Total + vCONCEPTOS.Item("59").Total + vCONCEPTOS.Item("65").Total + vCONCEPTOS.Item("REDO").Total)
                End If

            Catch ex As Exception
                MessageBox.Show("c_CHEQ1_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Cash net pay: the captured value follows the same Cap1, Cap2, Cap3 precedence as CHEQ.
        ''' Otherwise only EFECTIVO workers get PERC − DEDU, so a TOTA written for a card or check
        ''' worker in a PTU period is left as set.
        ''' </summary>
        Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim vCONCEPTOS = mCONCEPTOS
                'TOTA  
                If vCONCEPTOS.Item("TOTA").Capturado = True Then
                    If vCONCEPTOS.Item("TOTA").Cap1 <> 0 Then
                        vCONCEPTOS.Item("TOTA").Total = vCONCEPTOS.Item("TOTA").Cap1
                    ElseIf vCONCEPTOS.Item("TOTA").Cap2 <> 0 Then
                        vCONCEPTOS.Item("TOTA").Total = vCONCEPTOS.Item("TOTA").Cap2
                    ElseIf vCONCEPTOS.Item("TOTA").Cap3 <> 0 Then
                        vCONCEPTOS.Item("TOTA").Total = vCONCEPTOS.Item("TOTA").Cap3
                    ElseIf vCONCEPTOS.Item("TOTA").Cap1 = 0 Then
                        vCONCEPTOS.Item("TOTA").Total = vCONCEPTOS.Item("TOTA").Cap1
                    End If
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    vCONCEPTOS.Item("TOTA").Total = vCONCEPTOS.Item("PERC").Total - vCONCEPTOS.Item("DEDU").Total
                End If
            Catch ex As Exception
                MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
            End Try
        End Function

    End Class

End Namespace
