' Payroll formulas that fill concept totals for one worker and one period, with each method
' reading and writing entries of the shared concept collection by key. The day-count methods
' (DVIG, SEPD, DAUS, DPE, DDESC, DINCAP) produce values that the provision methods later read:
' DAUS, DINCAP, DNOM and DPEND feed the IMSS, INFONAVIT, SAR, bonus and vacation provisions. So
' the day concepts must be computed before the provisions, and DVIG before SEPD. Rates and day
' entitlements come from the global tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION and
' from gPARAMS02. Every method catches its own exception and shows it in a message box instead of
' rethrowing, so any total written before the failure stays in place.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.TIEMPO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
    ''' <summary>
    ''' Returns nothing useful, since the function value is never set; the result is written to
    ''' DVIG.Total. A manually captured DVIG takes priority and skips the whole calculation.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gDiasAusentismos As Double = 0
        Dim gDiasFaltas As Double = 0

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("DVIG").Capturado = True Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                            Exit Function
                        End If

                        ' Absence days (DVAC, DIASC, DPXP) are subtracted from the worker's days;
                        ' for example, 15 worked days less 2 + 1 + 0 leaves a DVIG of 12.
                        gDiasAusentismos = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total

                        ' Fault days are summed separately and only used for the override below;
                        ' they do not reduce DVIG directly.
                        gDiasFaltas = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - gDiasAusentismos


                        ' When PagoVigencia is "NO" and the period category starts with "Q", 15 or
                        ' more fault days force DVIG to exactly 15, replacing the subtraction
                        ' result.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And gDiasFaltas >= 15 Then
                                .Item("DVIG").Total = 15
                            End If
                        End If
                        ' Clamps at zero so that absences exceeding worked days never produce a
                        ' negative total.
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


    ''' <summary>
    ''' Needs DNOM and DVIG to be final before it runs. Cap1 holds one sixth of DNOM and Total holds
    ''' one sixth of DVIG; for example, a DVIG of 12 gives a SEPD of 2.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Dias As Integer = 0
        Dim Digital
        Try
            With mTRABAJADOR
                With mPERIODO

                    With mCONCEPTOS
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Digital = .Item("DNOM").Total / 6
                        Else
                            Digital = .Item("DVIG").Total / 6
                        End If

                        .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                        .Item("SEPD").Total = .Item("DVIG").Total / 6

                        ' Seven-day periods get no SEPD, so both values are zeroed after being
                        ' computed.
                        If mPERIODO.Dias = 7 Then
                            .Item("SEPD").Cap1 = 0
                            .Item("SEPD").Total = 0
                        End If

                        ' Also overwrites DAUS, so the DAUS value that remains depends on whether
                        ' this method or c_DAUS_DiasAusentismos runs last. With "NO" it is the sum
                        ' of eight fault, incapacity and other day concepts; otherwise it is a
                        ' flat 7.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        Else
                            .Item("DAUS").Total = 7
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' A nonzero Cap1, or the Capturado flag, marks a manual entry; this lets a
                    ' captured zero override the worker's own count.
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado = True Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ausentismos As DataTable
                    Dim days As Integer
                    With mPERIODO
                        ' Counts rows rather than summing a quantity, so each matching absence
                        ' record counts as one day.
                        ausentismos = mTRABAJADOR.GetAusentismos
                        days = 0
                        ' If the worker has no absence table, DPE stays 0.
                        If Not ausentismos Is Nothing Then
                            ' Both date bounds are inclusive. The backslash escapes keep the
                            ' slashes literal in Format, so the #MM/dd/yyyy# literal
                            ' DataTable.Select expects is produced whatever the culture. Only
                            ' records of type 'PE' are counted.
                            Dim Filter As String = "(fecha_ausentismo>=#" & Format(.FechaInicial, "MM\/dd\/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaFinal, "MM\/dd\/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                            Dim rows() As DataRow
                            rows = ausentismos.Select(Filter)
                            days = rows.Length
                        End If
                    End With

                    .Item("DPE").Total = days
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' Copies the worker's rest days without any manual-capture override, unlike DAUS
                ' and DINCAP.
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' Same manual-capture rule as DAUS: a nonzero Cap1 or the Capturado flag wins over
                ' the worker's incapacity days.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds the IMSS provision from period days, DAUS, DINCAP, DNOM and DPEND, so those totals
    ''' must already be computed. The rate columns are percentages, hence each division by 100.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR


                        Dim gSMDF As Double = gPARAMS02.SalarioMinimoDf
                        ' Salary caps are multiples of the minimum wage; for example, an SMDF of
                        ' 100 gives a 2500 IMSS cap and a 300 cap for the excess-salary term.
                        Dim gTopeIMSS As Double = gSMDF * 25
                        Dim gTopeRPyCV As Double = gSMDF * 3 'TOPE para RP y cv 3 SMF 18/11/2007

                        Dim gAPINF As Double = 0

                        Dim gDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' Stays 0 here, so every "+ gCorrecionDias" in this method adds nothing.
                        Dim gCorrecionDias As Integer = 0

                        Dim gCFP As Double
                        Dim gCPP As Double
                        Dim gPDP As Double
                        Dim gCRPP As Double
                        Dim gIVP As Double
                        Dim gGUARD As Double
                        Dim gRIESGO_TRABAJO As Double
                        Dim gRETIRO As Double = 0
                        Dim gIVST As Double
                        Dim gCVP As Double = 0
                        Dim gPROCV As Double
                        Dim gPROIV As Double
                        Dim gPRORP As Double
                        Dim gProv060And3 As Double
                        Dim gIVTR As Double
                        Dim gGUARDT As Double
                        Dim gPROCESARP As Double
                        Dim gPROVISION_GUARDT As Double
                        Dim gPROVISION_IVT As Double


                        Dim rows() As DataRow
                        ' Sorting FECHA descending and taking the first row selects the most
                        ' recent rate set dated up to now. If no row qualifies, all rates keep
                        ' their Double default of 0 and the matching terms become 0.
                        rows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                        Dim rowPoR As DataRow
                        If rows.Length > 0 Then
                            rowPoR = rows(0)
                            gCFP = rowPoR("cfp")
                            gCPP = rowPoR("cpp")
                            gPDP = rowPoR("pdp")
                            gCRPP = rowPoR("crpp")
                            gIVP = rowPoR("ivp")
                            gGUARD = rowPoR("guard")
                            gIVST = rowPoR("ivst")
                            gRETIRO = IIf(Not IsDBNull(rowPoR("retiro")), rowPoR("retiro"), 0)
                            gCVP = IIf(Not IsDBNull(rowPoR("cvp")), rowPoR("cvp"), 0)
                            gAPINF = IIf(Not IsDBNull(rowPoR("APINF")), rowPoR("APINF"), 0)
                        End If

                        ' Non-incapacity absences are DAUS minus DINCAP, truncated to Integer by
                        ' conversion. Some terms below subtract only incapacity days, others both
                        ' kinds.
                        Dim diasAusentismos As Integer = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DINCAP").Total
                        Dim gDiasIncap As Integer = mCONCEPTOS.Item("DINCAP").Total

                        ' The work-risk rate comes from the worker's employer-registration row;
                        ' with no row it is 0 and gIVTR becomes 0.
                        rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                        If rows.Length > 0 Then
                            rowPoR = rows(0)
                            gRIESGO_TRABAJO = rowPoR("RIESGO_TRABAJO")
                        Else
                            gRIESGO_TRABAJO = 0
                        End If
                        'GASTOS MEDICOS =============
                        gPROCESARP = gSMDF * (mPERIODO.Dias + gCorrecionDias - gDiasIncap) * (gCFP / 100)


                        'PRESTACIONES EN DINERO=================
                        If mTRABAJADOR.SueldoIntegrado > (gTopeRPyCV) Then 'Tope para RP y cv 3 SMF 18/11/2007
                            ' Only the salary above the 3-SMDF cap is charged; for example, a
                            ' salary of 400 with a cap of 300, 15 days and a 1.1% rate gives 100 ×
                            ' 15 × 0.011 = 16.5.
                            gPROCV = ((mTRABAJADOR.SueldoIntegrado) - (gTopeRPyCV)) * (mPERIODO.Dias + gCorrecionDias - gDiasIncap) * (gCPP / 100)
                        Else
                            gPROCV = 0
                        End If

                        '- PRESTACIONES EN DINERO PENSIONADOS, VIUDEZ
                        gPRORP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + gCorrecionDias - gDiasIncap) * (gPDP / 100)

                        gProv060And3 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + gCorrecionDias - gDiasIncap) * (gCRPP / 100)

                        'Invalidez y Vida
                        gIVTR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + gCorrecionDias - (gDiasIncap + diasAusentismos)) * (gRIESGO_TRABAJO / 100)

                        ' At or above the 25-SMDF cap, the capped base gSMDF × gIVST replaces the
                        ' worker's integrated salary.
                        If mTRABAJADOR.SueldoIntegrado >= gTopeIMSS Then
                            gPROIV = ((gSMDF * gIVST) * (mPERIODO.Dias - (gDiasIncap + diasAusentismos)) * (gIVP / 100))
                        Else
                            gPROIV = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + gCorrecionDias - (gDiasIncap + diasAusentismos)) * (gIVP / 100))
                        End If
                        'Guarderia
                        gGUARDT = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + gCorrecionDias - (gDiasIncap + diasAusentismos)) * (gGUARD / 100)


                        '18/11/2007 TOPE DE 25SMDF IMSS
                        If mTRABAJADOR.SueldoIntegrado >= gTopeIMSS Then
                            ' Uses the same cap switch as gPROIV, applied to the cvp and APINF
                            ' rates. The APINF term counts DNOM + DPEND days instead of period
                            ' days minus absences.
                            gPROVISION_GUARDT = ((gSMDF * gIVST) * (mPERIODO.Dias + gCorrecionDias - (gDiasIncap + diasAusentismos)) * (gCVP / 100))
                            gPROVISION_IVT = ((gSMDF * gIVST) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + gCorrecionDias) * (gAPINF / 100))
                        Else
                            gPROVISION_GUARDT = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + gCorrecionDias - (gDiasIncap + diasAusentismos)) * (gCVP / 100))
                            gPROVISION_IVT = (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + gCorrecionDias) * (gAPINF / 100))
                        End If


                        ' PROIV and PROCV are also stored on their own; PROCV receives the
                        ' cvp-rate term computed just above.
                        mCONCEPTOS.Item("PROIV").Total = gPROIV
                        mCONCEPTOS.Item("PROCV").Total = gPROVISION_GUARDT

                        ' PIMSP is the sum of eight of the terms above.
                        mCONCEPTOS.Item("PIMSP").Total = gPROCESARP + gPROCV + gPRORP + gProv060And3 + gIVTR + gPROIV + gGUARDT + gPROVISION_GUARDT


                    End With
                End With


            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim gCorrecionDias As Integer
                        Dim gDiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        gCorrecionDias = 0

                        ' One extra day is added only when all five conditions hold: a 31-day
                        ' starting month, a category starting with "Q", month-end period, a worker
                        ' type starting with "C", and PagoConfianza enabled.
                        If gDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            gCorrecionDias = 1
                        End If

                        Dim diasAusentismos As Integer = mCONCEPTOS.Item("DAUS").Total

                        ' The rate is a fixed 5%; for example, a salary of 300 over 15 days, plus
                        ' 1 correction day, minus 2 absence days gives 300 × 14 × 0.05 = 210.
                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + gCorrecionDias - diasAusentismos) * (5 / 100)
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gAntiguedad As Integer
        Try
            With mCONCEPTOS
                ' Seniority counts completed years. Someone hired in December whose period
                ' ends the next January gets 0 + 1 = 1.
                gAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim gDiasAguinaldo As Integer = 0
                Dim gProvAguinaldo As Double = 0

                ' The lookup key is worker type plus seniority, compared as text. With no matching
                ' row, the provision stays 0.
                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & gAntiguedad & "'")

                If rows.Length > 0 Then

                    gDiasAguinaldo = rows(0)("dias_aguinaldo")


                    ' The annual bonus days are prorated over 365 days of paid days; for example,
                    ' 15 bonus days, DNOM 15, DPEND 0 and a daily wage of 200 give 15/365 × 15 ×
                    ' 200 ≈ 123.29.
                    gProvAguinaldo = (gDiasAguinaldo / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PROAG").Total = gProvAguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same formula as c_PROAG_PROVISION_AGUINALDO_, but it also adds the 31-day correction to the
    ''' paid days and writes to AGUI instead.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gAntiguedad As Integer
        Dim gCorrecionDias As Integer
        Dim gDiasAguinaldo As Integer = 0
        Dim gProvAguinaldo As Double = 0
        Dim gDiasMes As Integer

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        gDiasMes = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        gCorrecionDias = 0

                        If gDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            gCorrecionDias = 1
                        End If

                        ' Same completed-years-plus-one seniority used by the other provisions, so
                        ' every table lookup uses the same row.
                        gAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                        Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & gAntiguedad & "'")


                        If rows.Length > 0 Then
                            gDiasAguinaldo = rows(0)("dias_aguinaldo")
                            'Se cambio a sueldo diario 21/11/2007


                            gProvAguinaldo = (gDiasAguinaldo / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + gCorrecionDias) * mTRABAJADOR.SueldoDiario
                        End If

                        mCONCEPTOS.Item("AGUI").Total = gProvAguinaldo
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gAntiguedad As Integer
        Dim gCorrecionDias As Integer
        Dim gDiasVacaciones As Integer = 0
        Dim gDiasMes As Integer
        Dim gProvVacaciones As Double = 0
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        gDiasMes = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        gCorrecionDias = 0

                        If gDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            gCorrecionDias = 1
                        End If

                        gAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & gAntiguedad & "'")
                        If rows.Length > 0 Then
                            gDiasVacaciones = rows(0)("dias_vacaciones")


                            ' Vacation days from the seniority row are prorated the same way as
                            ' the bonus days; for example, 6 days, 15 paid days and a daily wage
                            ' of 200 give 6/365 × 15 × 200 ≈ 49.32.
                            gProvVacaciones = (gDiasVacaciones / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + gCorrecionDias) * mTRABAJADOR.SueldoDiario
                        End If

                        mCONCEPTOS.Item("PVAC").Total = gProvVacaciones
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Has no correction day, unlike c_PVAC_PROVISION_VACACIONES_.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gAntiguedad As Integer
        Dim gDiasVacaciones As Integer = 0
        Dim gPorcentajePrima As Double = 0
        Dim gProvPrimaVacaciones As Double = 0
        Try
            With mCONCEPTOS

                gAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & gAntiguedad & "'")
                If rows.Length > 0 Then
                    gDiasVacaciones = rows(0)("dias_vacaciones")
                    gPorcentajePrima = rows(0)("porcentaje_prima")

                    ' Vacation proration scaled by the row's premium percentage; for example, 6
                    ' days, 15 paid days, a daily wage of 200 and 25% give about 12.33.
                    gProvPrimaVacaciones = (gDiasVacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (gPorcentajePrima / 100)
                End If

                .Item("PROPV").Total = gProvPrimaVacaciones
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim gCorrecionDias As Integer
                        Dim gDiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        gCorrecionDias = 0

                        If gDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            gCorrecionDias = 1
                        End If

                        Dim diasAusentismos As Integer = mCONCEPTOS.Item("DAUS").Total

                        ' The rate is a fixed 2% on the same day base as INFONAVIT; for example,
                        ' 300 × 14 × 0.02 = 84.
                        Dim gProvSAR As Double = mTRABAJADOR.SueldoIntegrado * (.Dias + gCorrecionDias - diasAusentismos) * (2 / 100)
                        mCONCEPTOS.Item("SAR").Total = gProvSAR
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Sets a fixed amount of 210 only for active workers matching this worker
                    ' type, company and branch. Otherwise AYDE.Total is left unchanged rather than
                    ' zeroed.
                    If .Activo = True Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                mCONCEPTOS.Item("AYDE").Total = 210
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
End Class
