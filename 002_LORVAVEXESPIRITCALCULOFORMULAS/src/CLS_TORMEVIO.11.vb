' Computes payroll concept totals for one worker and one period. Each method writes its result
' into the shared concept collection under a code such as "DINCAP", "PIMSP" or "PERC" instead of
' returning it, so none of the functions assigns a return value. Later methods read totals that
' earlier ones wrote: the contribution provision reads "DINCAP" and "DAUS", the provisions read
' "DNOM" and "DPEND", and the net-pay methods read "PERC" and "DEDU". The calling order must
' therefore put producers before consumers and the summing methods after every concept they add.
' Rates and day entitlements come from the global tables dbPORCIMSS, gdtREgPATRONALES and
' dbTIPOSINTEGRACION and from gPARAMS02. Every method catches its own exceptions and shows a
' message box, so a failure keeps any totals already written and lets the caller continue.
Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured value wins over the worker's figure. A nonzero Cap1 or a set Capturado flag makes
    ''' Cap1 the total, so a deliberately captured zero still overrides DiasIncapacidad. Example:
    ''' with Cap1 = 0 and Capturado False, the total becomes mTRABAJADOR.DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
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
    ''' Builds the provision as the sum of eight products of a daily amount, a day count and a
    ''' percentage. It also stores two of those parts on their own in "PROIV" and "PROCV". It reads
    ''' the "DINCAP" and "DAUS" totals, so c_DINCAP_DiasIncapacidad has to run before it.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        Dim vUMA As Double
                        ' The base is UMA_Diario only when AplicaUma is exactly "SI" (a
                        ' case-sensitive compare). Any other value falls back to SalarioMinimoDf.
                        vUMA = IIf(mCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The two limits are 25 and 3 times the base. With a base of 100 they are
                        ' 2500 and 300, and SueldoIntegrado is compared against them to choose
                        ' branches below.
                        Dim vTOPCV As Double = vUMA * 25
                        Dim vTAPCV As Double = vUMA * 3
                        Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' mDiasMes is never raised in this method, so every day count below is
                        ' Dias less the deducted days.
                        Dim mDiasMes As Integer = 0
                        'buscar porcentajes en tabla 
                        Dim vCFP As Double
                        Dim vCPP As Double
                        Dim vPDP As Double
                        Dim vCRPP As Double
                        Dim vCRP As Double
                        Dim vIVP As Double
                        Dim vGUARD As Double
                        Dim vIVST As Double
                        ' Retiro, cvp and APINF are read null-tolerantly with a default of 0,
                        ' while the other rate columns are converted directly; a DBNull there
                        ' throws and ends in the message box. If no rate row matches, every
                        ' percentage from this table stays 0. In that case only the term that uses
                        ' the worker's risk percentage can be nonzero.
                        Dim vRETIRO As Double = 0
                        Dim vCVP As Double = 0
                        Dim vAPINF As Double = 0

                        Dim dr() As DataRow
                        ' Takes the newest rate row dated on or before the period's start date, so
                        ' recalculating an old period uses the rates in force for that period.
                        dr = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                        If dr.Length > 0 Then
                            Dim row As DataRow
                            row = dr(0) 'tomar primero

                            vCFP = CDbl(row.Item("cfp"))
                            vCPP = CDbl(row.Item("cpp"))
                            vPDP = CDbl(row.Item("pdp"))
                            vCRPP = CDbl(row.Item("crpp"))
                            vIVP = CDbl(row.Item("ivp"))
                            vGUARD = CDbl(row.Item("guard"))
                            vIVST = CDbl(row.Item("ivst"))
                            vRETIRO = CDbl(IIf(Not IsDBNull(row.Item("retiro")), row.Item("retiro"), 0))
                            vCVP = CDbl(IIf(Not IsDBNull(row.Item("cvp")), row.Item("cvp"), 0))
                            vAPINF = CDbl(IIf(Not IsDBNull(row.Item("APINF")), row.Item("APINF"), 0))
                        End If
                        ' DAUS here is the absence total less the incapacity total. Adding DINCAP
                        ' + DAUS later therefore gives the absence total again, instead of
                        ' counting incapacity days twice. Example: DAUS total 3 and DINCAP 1 give
                        ' 2, and DINCAP + DAUS gives back 3. CInt rounds halves to even, so 2.5
                        ' becomes 2.
                        Dim DAUS As Integer = CInt(mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DINCAP").Total)
                        Dim DINCAP As Integer = CInt(mCONCEPTOS.Item("DINCAP").Total)
                        'obtenemos el porcentaje de riesgo de trabajo
                        Dim vRGOTRABAJO As Double
                        Dim drR() As DataRow
                        ' The worker's key is concatenated into the filter. With no matching row,
                        ' vRGOTRABAJO is 0 and the term that uses it contributes nothing.
                        drR = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                        If drR.Length > 0 Then
                            Dim rowR As DataRow
                            rowR = drR(0) 'tomar primero

                            vRGOTRABAJO = CDbl(rowR.Item("RIESGO_TRABAJO"))
                        Else
                            vRGOTRABAJO = 0.0
                        End If


                        ' This term uses the base instead of SueldoIntegrado and subtracts only
                        ' incapacity days. Example: base 100, Dias 15, DINCAP 1 and cfp 20 give
                        ' 100 * 14 * 0.20 = 280.
                        Dim vPROV_ENFERMEDADES As Double = vUMA * (mPERIODO.Dias + mDiasMes - DINCAP) * (vCFP / 100)
                        Dim vPROV_ENFERMEDADES_DINERO As Double
                        ' Only the part of SueldoIntegrado above three bases is charged. Example:
                        ' SueldoIntegrado 500, vTAPCV 300, 14 days and cpp 1.1 give 200 * 14 *
                        ' 0.011 = 30.8. At or below the limit the term is 0.
                        If .SueldoIntegrado > vTAPCV Then
                            vPROV_ENFERMEDADES_DINERO = (.SueldoIntegrado - vTAPCV) * (mPERIODO.Dias + mDiasMes - DINCAP) * (vCPP / 100)
                        Else
                            vPROV_ENFERMEDADES_DINERO = 0
                        End If

                        Dim vPROV_INVALIDEZVIDAMENTE As Double = .SueldoIntegrado * (mPERIODO.Dias + mDiasMes - DINCAP) * (vPDP / 100)
                        Dim vPROVGUARDER_PRESTETIM_TODOS As Double = .SueldoIntegrado * (mPERIODO.Dias + mDiasMes - DINCAP) * (vCRPP / 100)
                        ' This term takes its percentage from the worker's register row, not from
                        ' the rate row, and it subtracts both incapacity and absence days.
                        Dim vPROVISION_RETIRO As Double = .SueldoIntegrado * (mPERIODO.Dias + mDiasMes - (DINCAP + DAUS)) * (vRGOTRABAJO / 100)
                        Dim vPROV_IVCF As Double
                        ' From 25 bases up, the daily amount is capped at vUMA * vIVST instead of
                        ' following SueldoIntegrado. Example: base 100, ivst 25, Dias 15, 3
                        ' deducted days and ivp 0.625 give 100 * 25 * 12 * 0.00625 = 187.5.
                        If .SueldoIntegrado >= vTOPCV Then
                            vPROV_IVCF = vUMA * vIVST * (mPERIODO.Dias - (DINCAP + DAUS)) * (vIVP / 100)
                        Else
                            vPROV_IVCF = .SueldoIntegrado * (mPERIODO.Dias + mDiasMes - (DINCAP + DAUS)) * (vIVP / 100)

                        End If

                        Dim vPROV_GUARDERIA As Double = .SueldoIntegrado * (mPERIODO.Dias + mDiasMes - (DINCAP + DAUS)) * (vGUARD / 100)

                        Dim vPROV_IVCV As Double
                        Dim vPROVISION_AFORE As Double
                        ' The same 25-base cap decides the daily amount for the cvp and APINF
                        ' terms. The APINF term counts the DNOM and DPEND totals instead of the
                        ' period's days.
                        If .SueldoIntegrado >= vTOPCV Then
                            vPROV_IVCV = vUMA * vIVST * (mPERIODO.Dias + mDiasMes - (DINCAP + DAUS)) * (vCVP / 100)
                            vPROVISION_AFORE = vUMA * vIVST * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mDiasMes) * (vAPINF / 100)
                        Else
                            vPROV_IVCV = .SueldoIntegrado * (mPERIODO.Dias + mDiasMes - (DINCAP + DAUS)) * (vCVP / 100)
                            vPROVISION_AFORE = .SueldoIntegrado * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mDiasMes) * (vAPINF / 100)
                        End If
                        ' The two parts are written to their own concepts before the combined
                        ' total, so they can be shown separately.
                        mCONCEPTOS.Item("PROIV").Total = vPROV_IVCF
                        mCONCEPTOS.Item("PROCV").Total = vPROV_IVCV

                        ' The total is the eight terms computed above.
                        mCONCEPTOS.Item("PIMSP").Total = vPROV_ENFERMEDADES + vPROV_ENFERMEDADES_DINERO + vPROV_INVALIDEZVIDAMENTE + vPROVGUARDER_PRESTETIM_TODOS + vPROVISION_RETIRO + vPROV_IVCF + vPROV_GUARDERIA + vPROV_IVCV
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges 5 percent of SueldoIntegrado per paid day. Example: SueldoIntegrado 400, Dias 15,
    ''' DAUS 2 and no extra day give 400 * 13 * 0.05 = 260.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DAUS As Integer
                        Dim vPINFP As Double
                        Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mDiasMes As Integer = 0
                        ' One extra day is counted only when all five conditions hold: the start
                        ' month has 31 days, Categoria starts with "Q", IsMesFin is set, the
                        ' worker type starts with "C", and PagoConfianza is on. The same test is
                        ' repeated in the aguinaldo, vacation and SAR methods below.
                        If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            mDiasMes = 1
                        End If
                        DAUS = CInt(mCONCEPTOS.Item("DAUS").Total)
                        vPINFP = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDiasMes - DAUS)) * 0.05
                        mCONCEPTOS.Item("PINFP").Total = vPINFP
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Spreads the yearly aguinaldo days over the days in DNOM plus DPEND at SueldoDiario. Example:
    ''' 15 aguinaldo days, DNOM 15, DPEND 0 and SueldoDiario 300 give 15 / 365 * 15 * 300 ≈ 184.93.
    ''' With no matching table row, vAGUI stays 0 and PROAG is overwritten with 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Completed years of service at the period end, and the + 1 makes the first
                ' year 1. Example: hired in December with a period ending the next January
                ' gives 1.
                Dim ant As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dd() As DataRow
                ' The seniority value is concatenated inside quotes, so it is compared as text. A
                ' seniority that has no row in the table gives no match and a zero provision.
                dd = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")
                Dim vAGUI As Double
                Dim vAGUI_DIAS As Integer
                If dd.Length > 0 Then
                    Dim row As DataRow
                    row = dd(0) 'tomar primero

                    vAGUI_DIAS = CInt(row.Item("dias_aguinaldo"))
                    ' The / operator divides as floating point, so 15 / 365 is not truncated to 0
                    ' even though vAGUI_DIAS is an Integer.
                    vAGUI = (vAGUI_DIAS / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = vAGUI

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same calculation as c_PROAG_PROVISION_AGUINALDO_, except that the extra month-end day is
    ''' added to the worked days and the result goes to "AGUI". Example: DNOM 15 plus the extra day
    ''' gives 16 days in the product.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mDiasMes As Integer = 0
                        If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            mDiasMes = 1
                        End If
                        Dim ant As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim dd() As DataRow
                        dd = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")
                        Dim vAGUI As Double
                        Dim vAGUI_DIAS As Integer
                        If dd.Length > 0 Then
                            Dim row As DataRow
                            row = dd(0) 'tomar primero

                            vAGUI_DIAS = CInt(row.Item("dias_aguinaldo"))
                            vAGUI = (vAGUI_DIAS / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mDiasMes) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("AGUI").Total = vAGUI

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as the aguinaldo methods, but with dias_vacaciones and the extra month-end day,
    ''' written to "PVAC". With no matching row, PVAC is set to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mDiasMes As Integer = 0
                        If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            mDiasMes = 1
                        End If
                        Dim ant As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim dd() As DataRow
                        dd = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")
                        Dim vVAC As Double
                        Dim vVAC_DIAS As Integer
                        If dd.Length > 0 Then
                            Dim row As DataRow
                            row = dd(0) 'tomar primero

                            vVAC_DIAS = CInt(row.Item("dias_vacaciones"))
                            vVAC = (vVAC_DIAS / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mDiasMes) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("PVAC").Total = vVAC
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Scales the vacation provision by porcentaje_prima and adds no extra month-end day. Example:
    ''' 12 vacation days, 15 worked days, SueldoDiario 300 and 25 percent give 12 / 365 * 15 * 300 *
    ''' 0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim ant As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dd() As DataRow
                dd = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")
                Dim vVAC As Double
                Dim vVAC_DIAS As Integer
                If dd.Length > 0 Then
                    Dim row As DataRow
                    row = dd(0) 'tomar primero

                    vVAC_DIAS = CInt(row.Item("dias_vacaciones"))
                    Dim PorV As Double = CDbl(row.Item("porcentaje_prima"))
                    vVAC = (vVAC_DIAS / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorV / 100)
                End If
                .Item("PROPV").Total = vVAC

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Charges 2 percent of SueldoIntegrado per paid day. Inside the innermost With, .Dias refers
    ''' to mPERIODO. Example: SueldoIntegrado 400 and 16 paid days give 400 * 16 * 0.02 = 128.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim vSAR As Double
                        Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mDiasMes As Integer = 0
                        If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            mDiasMes = 1
                        End If
                        Dim DAUS As Integer
                        DAUS = CInt(mCONCEPTOS.Item("DAUS").Total)
                        vSAR = (mTRABAJADOR.SueldoIntegrado * (.Dias + mDiasMes - DAUS)) * 0.02
                        mCONCEPTOS.Item("SAR").Total = vSAR
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A fixed 210 is set only for an active worker of type "SAB" at company "003" and branch
    ''' "043". For every other worker, AYDE is not touched and keeps whatever total it already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim vAYDE As Double
                    If .Activo = True Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                vAYDE = 210
                                mCONCEPTOS.Item("AYDE").Total = vAYDE
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Both totals are reset first, so running the method again does not keep adding. It has to run
    ''' after every perception it sums has its final total. A concept of type "P" that both has
    ''' Totaliza set and has class "AJUSTE" is counted in PERC and in NOGR.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            Dim concepto As CLS_CONCEPTO
            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "P" And concepto.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += concepto.Total
                End If

                If concepto.TipoConcepto.Trim = "P" And concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DEDU is reset, then it sums every type "D" concept with Totaliza set. It must run after
    ''' those totals are final and before any net-pay method.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            Dim concepto As CLS_CONCEPTO
            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "D" And concepto.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The net is PERC minus DEDU, so the two summing methods must run first. All three payment
    ''' concepts are cleared, and the net goes into one of them based on TipoPago, compared
    ''' case-insensitively after trimming. Any other payment type leaves all three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim vNETO As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = vNETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = vNETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = vNETO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' CreaSobreGiro is called only when DEDU is nonzero. Inside the innermost With,
    ''' SecuenciaActual and Clave come from mPERIODO. A negative net is stored in SGIRO as a
    ''' positive amount, while the chosen payment concept still receives the negative net. Example:
    ''' PERC 1000 and DEDU 1200 give SGIRO 200 and TARJ -200. When DEDU is 0, SGIRO keeps its
    ''' previous value.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim vNETO As Double = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                        Dim VRES As Integer
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            VRES = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, vNETO, .Clave.Trim)

                            If vNETO < 0 Then
                                Dim vCrea As Double = vNETO * -1
                                mCONCEPTOS.Item("SGIRO").Total = vCrea
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If
                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0

                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = vNETO
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = vNETO
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = vNETO
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies only to card or cheque payment. It subtracts concepts "51", "59", "65" and "REDO"
    ''' from PERC instead of the DEDU total. For other payment types, CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overwrites TOTA with PERC minus DEDU only for cash payment. For any other payment type, TOTA
    ''' keeps its current value, so it must already be cleared if that matters.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

End Class
