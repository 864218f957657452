' Computes one worker's payroll concepts for one period: worked, absence, rest, incapacity and
' special-permit day counts, a set of employer provisions, a fixed allowance, and the sum of
' perceptions. Every function takes the worker, the period and the concept collection keyed by
' code. It reads other concepts' Totals and writes its result into a concept's Total instead of
' returning it. The global tables and parameters gPARAMS02, dbPORCIMSS, gdtREgPATRONALES and
' dbTIPOSINTEGRACION are shared state. Results depend on call order: DVIG feeds SEPD, DAUS and
' DINCAP feed the provisions, and PERC sums whatever Totals exist when it runs.
Imports ComponentFactory.Krypton.Toolkit
Imports NBA
Imports ComponentFactory.Krypton.Navigator
Imports System.Math
Imports LORVAVEX.ESPIRIT.PROCNOMINA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_IXNOMEX_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DVIG from a captured value, or from the worker's DiasTrabajados minus the DVAC, DIASC
    ''' and DPXP totals. Those three concepts must already hold this period's values.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONTPEOR As Integer = 0
        Dim ICTEOR As Integer = 0
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lCONTAR As Double = 0
        Dim lAUSENTES As Double = 0
        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            ' A captured value is taken as-is, so the quincenal override and the clamp at zero
            ' below do not apply to it.
            If lCONCEPTOS("DVIG").Capturado = True Then
                lCONCEPTOS("DVIG").Total = lCONCEPTOS("DVIG").Cap1
            Else
                ' Worked example: DiasTrabajados 15, DVAC 3, DIASC 0 and DPXP 0 give DVIG = 12.
                lCONTAR = lCONCEPTOS("DVAC").Total + lCONCEPTOS("DIASC").Total + lCONCEPTOS("DPXP").Total
                ' These five absence totals are used only by the quincenal test below; they are
                ' not subtracted from DVIG.
                lAUSENTES = lCONCEPTOS("DIASF").Total + lCONCEPTOS("DIASO").Total + lCONCEPTOS("DIASP").Total + lCONCEPTOS("DIASR").Total + lCONCEPTOS("DIASS").Total
                lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados - lCONTAR

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' When the category's first letter is Q and absences exceed worked days, DVIG
                    ' becomes the full DiasTrabajados, dropping the lCONTAR deduction. For
                    ' example, absences 16 against 15 worked days give DVIG = 15.
                    If Mid(lPERIODO.Categoria, 1, 1) = "Q" And lAUSENTES > lTRABAJADOR.DiasTrabajados Then lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados
                End If
                ' A deduction larger than the worked days gives a negative result, for example 5 -
                ' 7 = -2, which is stored as 0.
                If lCONCEPTOS("DVIG").Total < 0 Then
                    lCONCEPTOS("DVIG").Total = 0
                End If
            End If

NEXT_TRABAJADOR:

        Catch ex As Exception
            ' Errors are reported and swallowed; any concept Totals written before the error are
            ' kept.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes SEPD as one sixth of the day counts, with Cap1 from DNOM and Total from DVIG, and
    ''' then sets DAUS. DVIG must be computed first.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim ICTEOR As Integer = 0
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lRESULTADO

        Dim lIND As Integer = 0

        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                lRESULTADO = lCONCEPTOS("DNOM").Total / 6
            Else
                lRESULTADO = lCONCEPTOS("DVIG").Total / 6
            End If
            ' Worked example: DNOM 12 and DVIG 12 give Cap1 = 2 and Total = 2.
            lCONCEPTOS("SEPD").Cap1 = lCONCEPTOS("DNOM").Total / 6
            lCONCEPTOS("SEPD").Total = lCONCEPTOS("DVIG").Total / 6

            ' Seven-day periods get no SEPD: both values are reset after being computed.
            If lPERIODO.Dias = 7 Then
                lCONCEPTOS("SEPD").Cap1 = 0
                lCONCEPTOS("SEPD").Total = 0
            End If
            ' This overwrites DAUS. c_DAUS_DiasAusentismos also writes DAUS, so whichever runs
            ' later decides the value the provisions read. With PagoVigencia not "NO", DAUS is
            ' fixed at 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DIASF").Total + lCONCEPTOS("DINCAP").Total + _
                                           lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total + _
                                           lCONCEPTOS("DIASO").Total + lCONCEPTOS("DIASP").Total + _
                                           lCONCEPTOS("DIASR").Total + lCONCEPTOS("DIASS").Total
            Else
                lCONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS from the captured Cap1 when present, otherwise from the worker's DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 counts as captured even when Capturado is False. A capture flagged
            ' with Cap1 = 0 stores 0 rather than the worker's value.
            If lCONCEPTOS("DAUS").Cap1 <> 0 Or lCONCEPTOS("DAUS").Capturado = True Then
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DAUS").Cap1
            Else
                lCONCEPTOS("DAUS").Total = lTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date falls inside the period, with both
    ''' ends inclusive.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim dt As DataTable = lTRABAJADOR.GetAusentismos
            Dim rows() As DataRow
            Dim Filtro As String
            Dim Dias As Integer

            If Not (dt Is Nothing) Then
                ' DataTable.Select expects date literals between # signs in month/day/year order,
                ' hence the MM/dd/yyyy format.
                Filtro = "(fecha_ausentismo>=#" & Format(lPERIODO.FechaInicial, "MM/dd/yyyy") & "#)" _
                    & " AND (fecha_ausentismo<=#" & Format(lPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                rows = dt.Select(Filtro)
                ' Each matching row adds one day, so two rows on the same date count as 2.
                Dias = rows.Length
            End If

            ' When the worker has no absence table, Dias keeps its default 0 and DPE is set to 0.
            lCONCEPTOS("DPE").Total = Dias
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC with no capture override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            lCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as DAUS: a nonzero Cap1 or the Capturado flag wins, otherwise the worker's
    ''' DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("DINCAP").Cap1 <> 0 Or lCONCEPTOS("DINCAP").Capturado = True Then
                lCONCEPTOS("DINCAP").Total = lCONCEPTOS("DINCAP").Cap1
            Else
                lCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the PIMSP provision from eight rate-times-days terms. The base is either the worker's
    ''' SueldoIntegrado or lSUELDO, which is the UMA or the minimum wage depending on
    ''' PIMSP.AplicaUma. Rates come from dbPORCIMSS and the worker's risk rate from
    ''' gdtREgPATRONALES. DAUS and DINCAP must already be set.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim lSUELDO As Double
            Dim lLIMITE3SM As Double
            Dim lDOS_LIMITE3SM As Double
            Dim lCFP As Double
            Dim lCPP As Double
            Dim lPDP As Double
            Dim lCRPP As Double
            Dim lRPP As Double
            Dim lIVP As Double
            Dim lGUARDERIAS As Double
            Dim lIVST As Double
            Dim lIMSSIVP As Double
            Dim lIMSSGUARD As Double
            Dim lIMSSRETIRO As Double
            Dim lIMSSCV As Double
            Dim lIMSSAPINF As Double
            Dim lDIASM As Integer
            Dim lDNOMM As Integer
            Dim lDPENDM As Integer
            Dim lDMIMSSV As Double
            Dim lDMIMSSCV As Double
            Dim lIVPREAL As Double
            Dim lCVPREAL As Double
            Dim lIMSSRIESGO As Double
            Dim lSBCIVP As Double
            Dim lSBCCVP As Double

            'IMSS O FIJO (mensual)
            lSUELDO = IIf(lCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '25 veces salario minimo (bimestral)
            lDOS_LIMITE3SM = lSUELDO * 25

            '3 veces salario minimo (mensual)
            lLIMITE3SM = lSUELDO * 3

            Dim dd As Integer = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            lDPENDM = 0

            ' Cargo Patronal Directo
            ' Cargo Patronal Pensionado
            ' PREIM Dto.PC
            ' Cuota Reducida Patron.Pens
            Dim flnd As String
            Dim rows() As DataRow

            ' This takes the newest rate row dated on or before the period's start date. With no
            ' row, every rate stays 0 and the provision is 0.
            rows = dbPORCIMSS.Select("FECHA<=#" & lPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' With no rate row, the rate variables stay 0.
            If rows.Length > 0 Then
                With rows(0)
                    lCFP = .Item("cfp")
                    lCPP = .Item("cpp")
                    lPDP = .Item("pdp")
                    lCRPP = .Item("crpp")
                    lIVP = .Item("ivp")
                    lGUARDERIAS = .Item("guard")
                    lIVST = .Item("ivst")
                    ' Only these three columns fall back to 0 on DBNull; the others are assigned
                    ' directly.
                    lIMSSRETIRO = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                    lIMSSCV = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                    lIMSSAPINF = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)

                End With
            End If

            ' Because lDPENDM is 0, the first four terms use Dias - DINCAP days and the later
            ' terms use Dias - DAUS days, since lDNOMM + lDIASM = DAUS. Example: Dias 15, DAUS 2,
            ' DINCAP 1 give 14 and 13 days. These are Integer variables, so fractional totals are
            ' rounded.
            lDIASM = lCONCEPTOS("DAUS").Total - lCONCEPTOS("DINCAP").Total
            lDNOMM = lCONCEPTOS("DINCAP").Total

            ' The risk rate comes from the first row matching the worker's key; with no row it is
            ' 0, and so is the risk term.
            rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rows.Length > 0 Then
                With rows(0)
                    lRPP = .Item("RIESGO_TRABAJO")
                End With
            Else
                lRPP = 0
            End If

            ' Cargo Patronal Directo
            lDMIMSSV = lSUELDO * (lPERIODO.Dias + lDPENDM - lDNOMM) * (lCFP / 100)

            ' Cuota Obrera
            If mTRABAJADOR.SueldoIntegrado > lLIMITE3SM Then
                ' Only the part of the wage above three times lSUELDO is charged. Example: lSUELDO
                ' 100, SueldoIntegrado 500, 14 days, cpp 1.1 give (500 - 300) × 14 × 0.011 = 30.8.
                lDMIMSSCV = (mTRABAJADOR.SueldoIntegrado - lLIMITE3SM) * (lPERIODO.Dias + lDPENDM - lDNOMM) * (lCPP / 100)
            Else
                lDMIMSSCV = 0
            End If

            ' Prestaciones En Dinero / Prestaciones En Especie / Invalidez Y Vida
            lIVPREAL = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDPENDM - lDNOMM) * (lPDP / 100)

            ' Guarderias En Dinero / Prestaciones En Especie / Invalidez Y Vida
            lCVPREAL = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDPENDM - lDNOMM) * (lCRPP / 100)

            ' Riesgo de Trabajo
            lIMSSRIESGO = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDPENDM - (lDNOMM + lDIASM)) * (lRPP / 100)

            ' At or above 25 times lSUELDO, the wage base is replaced by lSUELDO times the table's
            ' ivst factor, so the term stops growing with the wage. Below that, the worker's
            ' SueldoIntegrado is used.
            If mTRABAJADOR.SueldoIntegrado >= lDOS_LIMITE3SM Then
                lIMSSIVP = lSUELDO * lIVST * (lPERIODO.Dias - (lDNOMM + lDIASM)) * (lIVP / 100)
            Else
                lIMSSIVP = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDPENDM - (lDNOMM + lDIASM)) * (lIVP / 100)
            End If

            ' Guarderias uses the worker's wage with no cap and the absence-reduced day count.
            lIMSSGUARD = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDPENDM - (lDNOMM + lDIASM)) * (lGUARDERIAS / 100)

            ' The same 25-times threshold and ivst-based base apply to the retiro-rate term
            ' lSBCIVP.
            If mTRABAJADOR.SueldoIntegrado >= lDOS_LIMITE3SM Then
                lSBCIVP = lSUELDO * lIVST * (lPERIODO.Dias + lDPENDM - (lDNOMM + lDIASM)) * (lIMSSCV / 100)
                lSBCCVP = lSUELDO * lIVST * ((lConceptos("DNOM").Total + lConceptos("DPEND").Total) + lDPENDM) * (lIMSSAPINF / 100)
            Else
                lSBCIVP = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDPENDM - (lDNOMM + lDIASM)) * (lIMSSCV / 100)
                lSBCCVP = mTRABAJADOR.SueldoIntegrado * ((lConceptos("DNOM").Total + lConceptos("DPEND").Total) + lDPENDM) * (lIMSSAPINF / 100)
            End If

            ' PROIV and PROCV receive two of the eight terms, and both are also included in the
            ' PIMSP sum.
            lCONCEPTOS("PROIV").Total = lIMSSIVP
            lCONCEPTOS("PROCV").Total = lSBCIVP
            lCONCEPTOS("PIMSP").Total = lDMIMSSV + lDMIMSSCV + lIVPREAL + lCVPREAL + lIMSSRIESGO + lIMSSIVP + lIMSSGUARD + lSBCIVP


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provision PINFP = SueldoIntegrado × (period days + possible extra day - DAUS) × 0.05. DAUS
    ''' must already be set.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim dd As Integer = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            ' The extra day is added only when all of these hold: the period starts in a 31-day
            ' month, the category starts with Q, IsMesFin is set, the worker type starts with C,
            ' and PagoConfianza is True.
            Dim lMESES_VACACIONES As Integer = 0
            'vacaciones - prov (para dias)
            'Si es quincenal Y contratos igual saco
            If dd = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin = True And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                lMESES_VACACIONES = 1
            End If
            'Fin prov de vacaciones

            Dim ld_prov As Double
            Dim ldaus As Integer

            ' DAUS is stored in an Integer here, so a fractional total is rounded before it is
            ' subtracted.
            ldaus = lCONCEPTOS("DAUS").Total

            ' Worked example: SueldoIntegrado 400, Dias 15, extra day 1, DAUS 2 give 400 × 14 ×
            ' 0.05 = 280.
            ld_prov = lTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lMESES_VACACIONES - ldaus) * 0.05


            lCONCEPTOS("PINFP").Total = ld_prov

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates the aguinaldo days found for the worker's type and seniority over the DNOM and
    ''' DPEND days, at the daily wage. This version adds no extra day.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Completed years of service plus one. Someone hired in December has seniority 1 in
            ' January, and the first year of service is 1.
            Dim lAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim ld_dias_aguinaldo As Integer
            Dim ls_sql As String
            Dim dt As DataTable

            Dim lProv_Aguinaldo As Double

            Dim rows() As DataRow
            ' Seniority is compared as text against the antiguedad column. With no matching row,
            ' the provision stays 0 and PROAG is set to 0.
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntiguedad & "'")
            If rows.Length > 0 Then
                With rows(0)
                    ld_dias_aguinaldo = .Item("dias_aguinaldo")

                    ' Worked example: 15 aguinaldo days, DNOM 15, DPEND 0, SueldoDiario 300 give
                    ' 15 / 365 × 15 × 300 ≈ 184.93.
                    lProv_Aguinaldo = (ld_dias_aguinaldo / 365 * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario)
                End With
            End If

            lCONCEPTOS("PROAG").Total = lProv_Aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like c_PROAG_PROVISION_AGUINALDO_ but writes AGUI and can add one extra day to the
    ''' prorated days.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lPERIODO As CLS_PERIODO

            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO

            Dim dd As Integer = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            ' The extra day follows the same five-part condition used by the INFONAVIT and SAR
            ' provisions.
            Dim lMESES_AGUINALDO As Integer = 0

            'Si es quincenal Y contratos igual saco
            If dd = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin = True And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                lMESES_AGUINALDO = 1
            End If

            Dim lAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim ld_dias_aguinaldo As Integer
            Dim rows() As DataRow

            Dim lProv_Aguinaldo As Double

            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntiguedad & "'")
            If rows.Length > 0 Then
                With rows(0)
                    ld_dias_aguinaldo = .Item("dias_aguinaldo")

                    ' Worked example: 15 aguinaldo days, DNOM 15, extra day 1, SueldoDiario 300
                    ' give 15 / 365 × 16 × 300 ≈ 197.26.
                    lProv_Aguinaldo = (ld_dias_aguinaldo / 365 * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lMESES_AGUINALDO) * mTRABAJADOR.SueldoDiario)
                End With
            End If

            lCONCEPTOS("AGUI").Total = lProv_Aguinaldo


        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the table's dias_vacaciones for the worker's type and seniority, plus the possible
    ''' extra day, and writes PVAC. With no matching row PVAC is 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lPERIODO As CLS_PERIODO

            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO

            Dim dd As Integer = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            Dim lMESES_VACACIONES As Integer = 0

            'Si es quincenal Y contratos igual saco
            If dd = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin = True And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                lMESES_VACACIONES = 1
            End If

            Dim lAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim ld_dias_vacaciones As Integer
            Dim rows() As DataRow

            Dim lProv_Vacaciones As Double


            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntiguedad & "'")
            If rows.Length > 0 Then
                With rows(0)
                    ld_dias_vacaciones = .Item("dias_vacaciones")

                    ' Worked example: 12 vacation days, DNOM 15, DPEND 0, extra day 1,
                    ' SueldoDiario 300 give 12 / 365 × 16 × 300 ≈ 157.81.
                    lProv_Vacaciones = (ld_dias_vacaciones / 365 * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lMESES_VACACIONES) * mTRABAJADOR.SueldoDiario)
                End With

            End If

            lCONCEPTOS("PVAC").Total = lProv_Vacaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates vacation days like PVAC, without the extra day, and scales the result by the row's
    ''' porcentaje_prima.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim ld_dias_vacaciones As Integer
            Dim ld_porcentaje_prima As Double
            Dim rows() As DataRow
            Dim lPROV_PrimaVacaciones As Double

            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntiguedad & "'")
            If rows.Length > 0 Then
                With rows(0)
                    ld_dias_vacaciones = .Item("dias_vacaciones")
                    ld_porcentaje_prima = .Item("porcentaje_prima")
                    ' Worked example: 12 days, DNOM 15, SueldoDiario 300, porcentaje_prima 25 give
                    ' 12 / 365 × 15 × 300 × 0.25 ≈ 36.99.
                    lPROV_PrimaVacaciones = (ld_dias_vacaciones / 365 * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (ld_porcentaje_prima / 100)

                End With
            End If

            lCONCEPTOS("PROPV").Total = lPROV_PrimaVacaciones

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same day count as the PINFP provision, with the extra day and the DAUS deduction, but at a
    ''' factor of 0.02.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lPERIODO As CLS_PERIODO


            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO

            'OR SI EL QUINCENAL LLEVA BONO DE MESES

            Dim dd As Integer = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            Dim lMESES_SAR As Integer = 0

            'Si es quincenal Y contratos igual saco
            If dd = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin = True And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                lMESES_SAR = 1
            End If

            Dim ld_prov As Double
            Dim ldaus As Integer

            ldaus = lCONCEPTOS("DAUS").Total

            ' Worked example: SueldoIntegrado 400 and 14 net days give 400 × 14 × 0.02 = 112.
            ld_prov = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lMESES_SAR - ldaus) * 0.02


            lCONCEPTOS("SAR").Total = ld_prov

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets AYDE to 210 only for an active worker of type "SAB" in company "003" and branch "043".
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc

            Dim lAYDE As Double


            lTRABAJADOR = mTRABAJADOR

            ' In every other case AYDE is left untouched rather than reset, so it keeps any
            ' earlier value.
            If lTRABAJADOR.Activo = True Then
                If lTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If lTRABAJADOR.ClaveCompania.Trim = "003" And lTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        lCONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the perceptions. It must run after every perception it should include, because it
    ''' reads whatever Totals are current.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim loConcepto As CLS_CONCEPTO

        Try
            ' Both sums are reset first, so running this twice does not double them.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each loConcepto In mCONCEPTOS
                ' PERC takes type "P" concepts flagged Totaliza, and NOGR takes type "P" concepts
                ' of class "AJUSTE". A concept matching both conditions is added to both sums.
                If loConcepto.TipoConcepto.Trim = "P" And loConcepto.Totaliza = True Then mCONCEPTOS("PERC").Total += loConcepto.Total
                If loConcepto.TipoConcepto.Trim = "P" And loConcepto.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += loConcepto.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

End Class
