' Computes one worker's payroll day counts, employer provisions and percepciones totals for one
' period, writing each result into the shared concept collection under its code. None of the
' functions assigns a return value, so each returns Nothing and its result exists only in the
' collection. The methods exchange data through that collection, the worker and period objects,
' gPARAMS02 and the global tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. DNOM, DPEND
' and the individual absence-day concepts are read as totals that must already be set. Call order
' matters: DINCAP before the DAUS sum in c_SEPD_SeptimoDia, DVIG before SEPD, DAUS before PIMSP,
' PINFP and SAR, and c_PERC_PERCEPCIONES_ last.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SFN

    Implements I_FORMULARIO


    '----------------------------------------------------------------------------------------------------
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*******************************************************
        Dim rTRABAJADOR As CLS_TRABAJADORc
        Dim rPERIODO As CLS_PERIODO
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rDVAC As Double = 0
        Dim rFA As Double = 0
        '*******************************************************
        Try

            rTRABAJADOR = mTRABAJADOR
            rPERIODO = mPERIODO
            rCONCEPTOS = mCONCEPTOS

            ' A captured value is taken as it stands. The zero clamp below applies only to the
            ' computed path.
            If rCONCEPTOS("DVIG").Capturado Then
                ' Only Cap1 is copied on this path. None of the vacation or absence concepts is
                ' read, so their totals need not be ready.
                rCONCEPTOS("DVIG").Total = rCONCEPTOS("DVIG").Cap1
            Else

                ' Only DVAC, DIASC and DPXP are ever subtracted from the days worked.
                rDVAC = rCONCEPTOS("DVAC").Total + rCONCEPTOS("DIASC").Total + rCONCEPTOS("DPXP").Total
                ' rFA adds DIASF, DIASO, DIASP, DIASR and DIASS. It is used only in the "Q"
                ' comparison below and is never subtracted from DVIG.
                rFA = rCONCEPTOS("DIASF").Total + rCONCEPTOS("DIASO").Total + rCONCEPTOS("DIASP").Total + rCONCEPTOS("DIASR").Total + rCONCEPTOS("DIASS").Total
                ' Example: 15 days worked, DVAC 3, DIASC 0 and DPXP 1 give DVIG 11. Every concept
                ' read here must already hold its total for this period.
                rCONCEPTOS("DVIG").Total = rTRABAJADOR.DiasTrabajados - rDVAC
                ' PagoVigencia is compared as exact text. Any value other than "NO" skips the "Q"
                ' override and keeps DiasTrabajados minus rDVAC.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Applies only when PagoVigencia is "NO" and the category starts with "Q". If
                    ' the absence days in rFA exceed the days worked, the vacation-type
                    ' subtraction is dropped and DVIG becomes the full days worked.
                    If Mid(rPERIODO.Categoria, 1, 1) = "Q" And rFA > rTRABAJADOR.DiasTrabajados Then
                        ' Example: on a "Q" period, 10 days worked, DVAC 3 and rFA 12 give DVIG 10
                        ' instead of 7.
                        rCONCEPTOS("DVIG").Total = rTRABAJADOR.DiasTrabajados
                    End If
                End If

                ' Example: 2 days worked and DVAC 5 give -3, which becomes 0 here. The clamp runs
                ' after the "Q" override, so it covers both computed branches.
                If rCONCEPTOS("DVIG").Total < 0 Then rCONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            ' Every method here reports a failure in a message box and returns normally. Any total
            ' set before the failure stays set.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & rTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    '----------------------------------------------------------------------------------------------------
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*******************************************************
        Dim rTRABAJADOR As CLS_TRABAJADORc
        Dim rPERIODO As CLS_PERIODO
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rSEPD As Object
        Dim rDiasVacaciones As Integer = 0
        '*******************************************************
        Try

            rTRABAJADOR = mTRABAJADOR
            rPERIODO = mPERIODO
            rCONCEPTOS = mCONCEPTOS


            If gPARAMS02.PagoVigencia = "NO" Then
                rSEPD = (rCONCEPTOS("DNOM").Total) / 6
            Else
                rSEPD = (rCONCEPTOS("DVIG").Total) / 6
            End If
            ' Cap1 always holds DNOM/6 and Total always holds DVIG/6, whatever PagoVigencia says.
            ' Example: DVIG 12 gives 2 seventh days. DVIG must already be computed.
            rCONCEPTOS("SEPD").Cap1 = (rCONCEPTOS("DNOM").Total) / 6
            ' VB's / always divides in floating point, so DVIG 11 gives about 1.83 before any
            ' conversion Total applies. DNOM is divided the same way into Cap1.
            rCONCEPTOS("SEPD").Total = (rCONCEPTOS("DVIG").Total) / 6
            ' Seven-day periods get no separate seventh-day amount.
            If rPERIODO.Dias = 7 Then
                ' This check runs after both writes and never reads SEPD.Capturado. A seven-day
                ' period therefore zeroes both values whatever PagoVigencia or any captured value
                ' says.
                rCONCEPTOS("SEPD").Cap1 = 0
                rCONCEPTOS("SEPD").Total = 0
            End If

            ' This writes DAUS.Total, and c_DAUS_DiasAusentismos writes it too. Whichever of the
            ' two runs later decides the value that PINFP and SAR subtract. When PagoVigencia is
            ' not "NO", DAUS is a flat 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Adds eight day concepts, including DINCAP, DIASM and DIAST, which rFA in
                ' c_DVIG_DiasTrabajados leaves out. Each must be set before this runs. Example:
                ' DIASF 1 and DINCAP 2, with the rest 0, give DAUS 3.
                rCONCEPTOS("DAUS").Total = rCONCEPTOS("DIASF").Total + rCONCEPTOS("DINCAP").Total + rCONCEPTOS("DIASM").Total + rCONCEPTOS("DIAST").Total + rCONCEPTOS("DIASO").Total + rCONCEPTOS("DIASP").Total + rCONCEPTOS("DIASR").Total + rCONCEPTOS("DIASS").Total
            Else
                ' Example: in a 15-day period, PINFP and SAR then pay on 15 - 7 = 8 days whatever
                ' the worker's absences were, unless c_DAUS_DiasAusentismos runs afterwards.
                rCONCEPTOS("DAUS").Total = 7
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & rTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    '----------------------------------------------------------------------------------------------------
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '*******************************************************
        Dim matrabajador As CLS_TRABAJADORc
        Dim macumula As CLS_COLLECTION_CONCEPTOS
        '*******************************************************
        Try
            matrabajador = mTRABAJADOR
            macumula = mCONCEPTOS

            ' A captured Cap1 of 0 still wins, because Capturado counts on its own.
            If macumula("DAUS").Cap1 <> 0 Or macumula("DAUS").Capturado Then
                ' A nonzero Cap1 also wins when Capturado is False. A Cap1 value left in the
                ' concept therefore overrides the worker's absence days.
                macumula("DAUS").Total = macumula("DAUS").Cap1
            Else
                ' This fallback takes DiasAusentismo from the worker object and ignores the eight
                ' day concepts that c_SEPD_SeptimoDia sums.
                macumula("DAUS").Total = matrabajador.DiasAusentismo
            End If

        Catch ex As Exception
            ' Unlike c_DVIG_DiasTrabajados and c_SEPD_SeptimoDia, this message carries no worker
            ' key.
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '*******************************************************
        Dim rTRABAJADOR As CLS_TRABAJADORc
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rPERIODO As CLS_PERIODO
        Dim rAUSENTISMOS As DataTable
        Dim rROWS() As DataRow
        Dim rFILTRO As String
        Dim rRESTA As Integer

        '*******************************************************
        Try

            rTRABAJADOR = mTRABAJADOR
            rCONCEPTOS = mCONCEPTOS
            rPERIODO = mPERIODO
            ' A Nothing result is handled by the next test, and DPE is then written as 0.
            rAUSENTISMOS = rTRABAJADOR.GetAusentismos()

            If rAUSENTISMOS IsNot Nothing Then
                ' DataTable expressions read #...# date literals as month/day/year, hence the
                ' fixed format. Both ends of the period are inclusive.
                rFILTRO = "(fecha_ausentismo>=#" & Format(rPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " &
                "(fecha_ausentismo<=#" & Format(rPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " &
                "(tipo_ausentismo IN ('PE'))"
                ' The filter needs fecha_ausentismo and tipo_ausentismo columns. A missing column
                ' makes Select throw, and the catch then leaves DPE unchanged. Only rows typed
                ' exactly 'PE' count, and if none match, DPE becomes 0.
                rROWS = rAUSENTISMOS.Select(rFILTRO)
                ' Each matching 'PE' row counts as one day, so two rows on the same date count
                ' twice.
                rRESTA = rROWS.Length
            End If

            ' Without an absence table, rRESTA keeps its default of 0.
            rCONCEPTOS("DPE").Total = rRESTA

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function
    '----------------------------------------------------------------------------------------------------
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '*******************************************************
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        '*******************************************************
        Try
            rCONCEPTOS = mCONCEPTOS
            ' DDESC is copied straight from the worker with no Cap1 or Capturado check, so every
            ' run overwrites any captured value.
            rCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function
    '----------------------------------------------------------------------------------------------------
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '*******************************************************
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        '*******************************************************
        Try
            rCONCEPTOS = mCONCEPTOS

            ' A captured Cap1 of 0 still overrides the worker's disability days, because Capturado
            ' counts on its own.
            If rCONCEPTOS("DINCAP").Cap1 <> 0 Or rCONCEPTOS("DINCAP").Capturado Then
                rCONCEPTOS("DINCAP").Total = rCONCEPTOS("DINCAP").Cap1
            Else
                ' These days feed the DAUS sum in c_SEPD_SeptimoDia and the split into rDSIN_INC
                ' and rDINC in c_PIMSP_PROVISION_IMSS_.
                rCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------------
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*******************************************************
        Dim rPERIODO As CLS_PERIODO
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rTRABAJADOR As CLS_TRABAJADORc
        Dim rROWS() As DataRow
        Dim rROW As DataRow
        Dim rUMA As Double
        Dim rTOPE1 As Double
        Dim rTOPE2 As Double
        Dim rCFP As Double
        Dim rCPP As Double
        Dim rPDP As Double
        Dim rCRPP As Double
        Dim rIVA As Double
        Dim rRIESGO As Double
        Dim rDIASI As Integer
        Dim rGUARD As Double
        Dim rCUOTA_MP As Double
        Dim rCUOTA_P As Double
        Dim rCUOTA_PG As Double
        Dim rCUOTA_PCRP As Double
        Dim rCUOTA_RC As Double
        Dim rCUOTA_IV As Double
        Dim rCUOTA_GUARD As Double
        Dim rCUOTA_IV_RC As Double
        Dim rCUOTA_APINF As Double
        Dim rDINC As Integer
        Dim rDSIN_INC As Integer
        Dim rFAC_RC As Double
        Dim rVIEJO_RET As Double
        Dim rPCV As Double
        Dim rDAPROVOL As Double
        '*******************************************************
        Try
            rPERIODO = mPERIODO
            rCONCEPTOS = mCONCEPTOS
            rTRABAJADOR = mTRABAJADOR

            ' IIf evaluates both values before choosing. Only the exact text "SI" in the PIMSP
            ' concept's AplicaUma selects UMA_Diario. Any other value falls back to
            ' SalarioMinimoDf.
            rUMA = IIf(rCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Example: a UMA of 100 gives a ceiling of 2500 and a threshold of 300. The excess
            ' quota then applies only to the part of the integrated salary above 300 per day.
            rTOPE1 = rUMA * 25
            rTOPE2 = rUMA * 3
            ' rSBC caps the integrated salary at 25 times the base. Example: with a base of 100, a
            ' salary of 3000 gives rSBC 2500, and a salary of 800 stays 800.
            Dim rSBC As Double = Math.Min(mTRABAJADOR.SueldoIntegrado, rTOPE1)
            Dim rDiasdelmes = DateTime.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
            ' rDIASI stays 0 in this method, so every "+ rDIASI" term adds nothing.
            rDIASI = 0

            '*** procura los porcentajes
            rROWS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            ' The descending sort puts the latest rate row dated up to now first, so rROWS(0)
            ' holds the rates in force. With no such row every rate stays 0, and every quota
            ' except RC comes out 0, since RC depends only on the registry risk rate.
            If rROWS.Length > 0 Then
                rROW = rROWS(0)
                rCFP = rROW("cfp")
                rCPP = rROW("cpp")
                rPDP = rROW("pdp")
                rCRPP = rROW("crpp")
                rIVA = rROW("ivp")
                rGUARD = rROW("guard")
                ' The ivst value multiplies the base in the IV, CV and APINF quotas, but only when
                ' the salary reaches the 25-times ceiling.
                rFAC_RC = rROW("ivst")
                ' IIf reads rROW("retiro") in both cases. The DBNull test then picks 0 so that a
                ' null is never converted to Double.
                rVIEJO_RET = IIf(Not IsDBNull(rROW("retiro")), rROW("retiro"), 0)
                rPCV = IIf(Not IsDBNull(rROW("cvp")), rROW("cvp"), 0)
                ' Only retiro, cvp and APINF accept DBNull. A null in any other rate column
                ' throws, and the catch then leaves PIMSP, PROIV and PROCV as they were.
                rDAPROVOL = IIf(Not IsDBNull(rROW("APINF")), rROW("APINF"), 0)
            End If

            '------------------------------------------------------------
            rDINC = rCONCEPTOS("DAUS").Total - rCONCEPTOS("DINCAP").Total
            ' DAUS is split into DINCAP days (rDSIN_INC) and the remaining absences (rDINC).
            ' Example: DAUS 5 and DINCAP 2 give rDINC 3 and rDSIN_INC 2. MP, P, PG and PCRP then
            ' use Dias - 2, while RC, IV, GUARD and CV use Dias - 5.
            rDSIN_INC = rCONCEPTOS("DINCAP").Total

            ' CLAVE_TRABAJADOR is matched as text against the worker key without trimming it.
            rROWS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" &
                                            mTRABAJADOR.Clave & "'")
            '------------------------------------------------------------
            If rROWS.Length > 0 Then
                rROW = rROWS(0)
                ' Uses the first registry row that matches the worker's key. With no match, the
                ' risk rate is 0 and the risk quota is 0.
                rRIESGO = rROW("RIESGO_TRABAJO")
            Else
                rRIESGO = 0
            End If

            '------------------------------------------------------------
            rCUOTA_MP = rUMA * (rPERIODO.Dias + rDIASI - rDSIN_INC) * (rCFP / 100)
            '----------------------------------------------------------------
            If mTRABAJADOR.SueldoIntegrado > rTOPE2 Then
                ' Example: base 100, salary 3000, Dias 15, no DINCAP days and cpp 1 give (2500 -
                ' 300) * 15 * 0.01 = 330. The capped rSBC keeps the excess from growing past the
                ' ceiling.
                rCUOTA_P = (rSBC - rTOPE2) * (rPERIODO.Dias + rDIASI - rDSIN_INC) * (rCPP / 100)
            Else
                rCUOTA_P = 0
            End If
            '----------------------------------------------------------------
            rCUOTA_PG = rSBC * (rPERIODO.Dias + rDIASI - rDSIN_INC) * (rPDP / 100)
            '----------------------------------------------------------------
            rCUOTA_PCRP = rSBC * (rPERIODO.Dias + rDIASI - rDSIN_INC) * (rCRPP / 100)
            '----------------------------------------------------------------
            rCUOTA_RC = rSBC * (rPERIODO.Dias + rDIASI - (rDSIN_INC + rDINC)) * (rRIESGO / 100)
            '----------------------------------------------------------------
            If mTRABAJADOR.SueldoIntegrado >= rTOPE1 Then
                ' At or above the ceiling, the base becomes rUMA * rFAC_RC instead of rSBC.
                ' Nothing clamps the day factor, so a DAUS larger than Dias makes this quota, and
                ' every other quota that subtracts absences, negative.
                rCUOTA_IV = rUMA * rFAC_RC * (rPERIODO.Dias - (rDSIN_INC + rDINC)) * (rIVA / 100)
            Else
                ' Below the ceiling SueldoIntegrado equals rSBC, so this branch matches the rSBC
                ' form used by the other quotas.
                rCUOTA_IV = mTRABAJADOR.SueldoIntegrado * (rPERIODO.Dias + rDIASI - (rDSIN_INC + rDINC)) * (rIVA / 100)
            End If
            ' GUARD uses rSBC in both salary ranges. IV and CV instead switch to rUMA * rFAC_RC at
            ' the ceiling.
            rCUOTA_GUARD = rSBC * (rPERIODO.Dias + rDIASI - (rDSIN_INC + rDINC)) * (rGUARD / 100)
            '*******************************************************************************
            If mTRABAJADOR.SueldoIntegrado >= rTOPE1 Then
                ' CV follows the same two-branch basis as IV but uses the cvp rate, which is 0
                ' when that column is DBNull.
                rCUOTA_IV_RC = rUMA * rFAC_RC * (rPERIODO.Dias + rDIASI - (rDSIN_INC + rDINC)) * (rPCV / 100)
                ' APINF counts DNOM + DPEND days rather than the period's Dias, and it subtracts
                ' no absences.
                rCUOTA_APINF = rUMA * rFAC_RC * (rCONCEPTOS("DNOM").Total + rCONCEPTOS("DPEND").Total + rDIASI) * (rDAPROVOL / 100)
            Else
                rCUOTA_IV_RC = mTRABAJADOR.SueldoIntegrado * (rPERIODO.Dias + rDIASI - (rDSIN_INC + rDINC)) * (rPCV / 100)
                rCUOTA_APINF = mTRABAJADOR.SueldoIntegrado * (rCONCEPTOS("DNOM").Total + rCONCEPTOS("DPEND").Total + rDIASI) * (rDAPROVOL / 100)
            End If
            '*******************************************************************************

            rCONCEPTOS("PROIV").Total = rCUOTA_IV
            ' PROIV and PROCV hold the IV and CV quotas separately, and the same two amounts are
            ' also included in PIMSP.
            rCONCEPTOS("PROCV").Total = rCUOTA_IV_RC

            rCONCEPTOS("PIMSP").Total = rCUOTA_MP +
                                        rCUOTA_P +
                                        rCUOTA_PG +
                                        rCUOTA_PCRP +
                                        rCUOTA_RC +
                                        rCUOTA_IV +
                                        rCUOTA_GUARD +
                                        rCUOTA_IV_RC
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*******************************************************
        Dim rTRABAJADOR As CLS_TRABAJADORc
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rPERIODO As CLS_PERIODO
        Dim rNDIAS As Integer
        Dim rDIASI As Integer
        Dim vAumentaAjuste As Integer

        '*******************************************************
        Try
            rTRABAJADOR = mTRABAJADOR
            rCONCEPTOS = mCONCEPTOS
            rPERIODO = mPERIODO
            rNDIAS = DateTime.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
            vAumentaAjuste = 0
            ' Adds one day only for month-end "Q" periods of 31-day months, for worker types
            ' starting with "C", and only when PagoConfianza is set. The month is taken from
            ' FechaInicial. AGUI, PVAC and SAR use the same test.
            If rNDIAS = 31 And Mid(rPERIODO.Categoria, 1, 1) = "Q" And rPERIODO.IsMesFin And Mid(rTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then vAumentaAjuste = 1

            ' DAUS is copied into an Integer, so any fractional DAUS total becomes a whole number
            ' before the subtraction.
            rDIASI = rCONCEPTOS("DAUS").Total

            ' 5% of the integrated salary per paid day. Example: salary 500, Dias 15, adjustment 1
            ' and DAUS 2 give 500 * 14 * 0.05 = 350. DAUS must be final before this runs.
            rCONCEPTOS("PINFP").Total = (rTRABAJADOR.SueldoIntegrado) *
                                        ((rPERIODO.Dias + vAumentaAjuste) - rDIASI) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*******************************************************
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rROWS() As DataRow
        Dim rAntig As Integer
        Dim rDias As Integer
        Dim rProvision As Double
        Try

            rCONCEPTOS = mCONCEPTOS
            ' DateDiff by year counts calendar-year changes, not completed years, and one is
            ' added. A worker hired in December with a period ending the next January gets 2.
            rAntig = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' antiguedad is matched as text. With no matching row, rProvision stays 0 and PROAG is
            ' set to 0.
            rROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & _
                                              mTRABAJADOR.TipoTrabajador.Trim & _
                                              "' AND antiguedad = '" & _
                                              rAntig & _
                                              "'")
            ' The same dbTIPOSINTEGRACION filter is built in PROAG, AGUI, PVAC and PROPV. Only the
            ' column read from the matched row differs.
            If rROWS.Length > 0 Then
                ' A DBNull in dias_aguinaldo throws when converted to Integer, and the catch then
                ' leaves PROAG at its prior value.
                rDias = rROWS(0)("dias_aguinaldo")

                ' Example: 15 bonus days, DNOM + DPEND of 15 and a daily salary of 300 give 15/365
                ' * 15 * 300 ≈ 184.93.
                rProvision = ((rDias / 365) * (rCONCEPTOS("DNOM").Total + rCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario)
            End If

            rCONCEPTOS("PROAG").Total = rProvision

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*******************************************************
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rTRABAJADOR As CLS_TRABAJADORc
        Dim rPERIODO As CLS_PERIODO
        Dim rROWS() As DataRow
        Dim rAntig As Integer
        Dim rDias As Integer
        Dim rProvision As Double
        '*******************************************************
        Try
            rCONCEPTOS = mCONCEPTOS
            rTRABAJADOR = mTRABAJADOR
            rPERIODO = mPERIODO
            Dim rDiasdelmes = DateTime.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
            Dim vDELTRABAJADOREnPeriodo31 As Integer = 0
            ' This is the same five-part test as in PINFP. And evaluates every operand, so
            ' TipoTrabajador is trimmed even when an earlier condition is false, and a Nothing
            ' TipoTrabajador throws.
            If rDiasdelmes = 31 And Mid(rPERIODO.Categoria, 1, 1) = "Q" And rPERIODO.IsMesFin And Mid(rTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then vDELTRABAJADOREnPeriodo31 = 1

            ' Example: a worker hired in March of one year, with FechaFinal in June three years
            ' later, gets DateDiff 3 and rAntig 4. The lookup then uses antiguedad '4'.
            rAntig = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" &
                                              mTRABAJADOR.TipoTrabajador.Trim &
                                              "' AND antiguedad = '" &
                                              rAntig &
                                              "'")
            If rROWS.Length > 0 Then
                ' Example: 15 days from the row, DNOM + DPEND of 15, an adjustment of 1 and a
                ' daily salary of 300 give 15/365 * 16 * 300 ≈ 197.26.
                rDias = rROWS(0)("dias_aguinaldo")

                ' Same formula as PROAG, plus the month-end adjustment day.
                rProvision = ((rDias / 365) * (rCONCEPTOS("DNOM").Total + rCONCEPTOS("DPEND").Total + vDELTRABAJADOREnPeriodo31) * mTRABAJADOR.SueldoDiario)
            End If

            rCONCEPTOS("AGUI").Total = rProvision

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*******************************************************
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rTRABAJADOR As CLS_TRABAJADORc
        Dim rPERIODO As CLS_PERIODO
        Dim rROWS() As DataRow
        Dim rAntig As Integer
        Dim rDias As Integer
        Dim rProvision As Double
        '*******************************************************
        Try
            rCONCEPTOS = mCONCEPTOS
            rTRABAJADOR = mTRABAJADOR
            rPERIODO = mPERIODO
            Dim rDiasdelmes = DateTime.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
            Dim vDELTRABAJADOREnPeriodo31 As Integer = 0
            If rDiasdelmes = 31 And Mid(rPERIODO.Categoria, 1, 1) = "Q" And rPERIODO.IsMesFin And Mid(rTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then vDELTRABAJADOREnPeriodo31 = 1

            rAntig = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & _
                                              mTRABAJADOR.TipoTrabajador.Trim & _
                                              "' AND antiguedad = '" & _
                                              rAntig & _
                                              "'")
            If rROWS.Length > 0 Then
                ' Example: 12 vacation days, DNOM + DPEND of 15, no adjustment and a daily salary
                ' of 300 give 12/365 * 15 * 300 ≈ 147.95.
                rDias = rROWS(0)("dias_vacaciones")

                ' Same basis as AGUI, but uses vacation days instead of bonus days.
                rProvision = ((rDias / 365) * (rCONCEPTOS("DNOM").Total + rCONCEPTOS("DPEND").Total + vDELTRABAJADOREnPeriodo31) * mTRABAJADOR.SueldoDiario)
            End If

            ' With no matching row, rProvision keeps its default of 0, and PVAC is set to 0.
            rCONCEPTOS("PVAC").Total = rProvision

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*******************************************************
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rROWS() As DataRow
        Dim rAntig As Integer
        Dim rDias As Integer
        Dim rProvision As Double
        '*******************************************************
        Try
            rCONCEPTOS = mCONCEPTOS
            rAntig = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & _
                                              mTRABAJADOR.TipoTrabajador.Trim & _
                                              "' AND antiguedad = '" & _
                                              rAntig & _
                                              "'")
            If rROWS.Length > 0 Then
                rDias = rROWS(0)("dias_vacaciones")
                ' porcentaje_prima is read from the same row as dias_vacaciones. A DBNull there
                ' throws on conversion, and the catch then leaves PROPV unchanged.
                Dim rPrima As Double = rROWS(0)("porcentaje_prima")

                ' No adjustment day here. Example: 12 vacation days, a 25 percent premium, 15 days
                ' and a daily salary of 300 give 12/365 * 15 * 300 * 0.25 ≈ 36.99.
                rProvision = ((rDias / 365) * (rCONCEPTOS("DNOM").Total + rCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (rPrima / 100))
            End If

            rCONCEPTOS("PROPV").Total = rProvision

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*******************************************************
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rTRABAJADOR As CLS_TRABAJADORc
        Dim rPERIODO As CLS_PERIODO
        Dim rSAR As Double
        Dim rDAUS As Integer
        Dim vAumentaAjuste As Integer
        '*******************************************************
        Try
            rCONCEPTOS = mCONCEPTOS
            rTRABAJADOR = mTRABAJADOR
            rPERIODO = mPERIODO
            Dim rDiasdelmes = DateTime.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
            vAumentaAjuste = 0
            If rDiasdelmes = 31 And Mid(rPERIODO.Categoria, 1, 1) = "Q" And rPERIODO.IsMesFin And Mid(rTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then vAumentaAjuste = 1

            ' As in PINFP, DAUS is copied into an Integer before the subtraction.
            rDAUS = rCONCEPTOS("DAUS").Total
            ' 2% on the same day basis as PINFP, including the adjustment day and the DAUS
            ' subtraction.
            rSAR = (mTRABAJADOR.SueldoIntegrado) * ((rPERIODO.Dias + vAumentaAjuste) - rDAUS) * 0.02

            ' Example: integrated salary 500, Dias 15, no adjustment and DAUS 0 give 500 * 15 *
            ' 0.02 = 150.
            rCONCEPTOS("SAR").Total = rSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*******************************************************
        Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rTRABAJADOR As CLS_TRABAJADORc
        Dim rSAR As Double
        '*******************************************************
        Try
            rCONCEPTOS = mCONCEPTOS
            rTRABAJADOR = mTRABAJADOR
            ' Pays 210 only to active "SAB" workers of company "003" and branch "043". For
            ' everyone else, AYDE.Total is not touched and keeps its prior value.
            If rTRABAJADOR.Activo Then
                If rTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    ' And evaluates both sides, so ClaveSucursal is trimmed even when the company
                    ' does not match. A Nothing in either property throws, and the catch leaves
                    ' AYDE unchanged.
                    If rTRABAJADOR.ClaveCompania.Trim = "003" And
                       rTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        ' The 210 is assigned, not added, so running this again gives the same
                        ' value.
                        rCONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '*******************************************************
        Dim mCONCEPTO As CLS_CONCEPTO
        '*******************************************************
        Try
            ' Both totals are reset first so repeated runs do not accumulate. This must run after
            ' every concept it adds up.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            ' The loop visits every concept in the collection, PERC and NOGR included, and adds
            ' each Total as it stands at this moment.
            For Each mCONCEPTO In mCONCEPTOS
                ' And evaluates both operands. A Nothing TipoConcepto or ClaseCon makes Trim
                ' throw, and the catch then leaves PERC and NOGR holding the partial sums reached
                ' so far.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    ' Example: percepciones of 1000 and 200 with Totaliza set, plus one of 50
                    ' without it, give PERC 1200.
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
                ' NOGR takes "AJUSTE" percepciones whether or not Totaliza is set, so the same
                ' amount can land in both PERC and NOGR.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    ' Example: an "AJUSTE" percepcion of 50 with Totaliza unset adds 50 to NOGR
                    ' and nothing to PERC.
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
