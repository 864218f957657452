' Payroll concept calculations for one worker and one period, written as a partial class. Each
' public function reads the worker, the period and a collection of concepts keyed by short codes,
' and writes results into the Total (and sometimes Cap1) of entries in that collection; none
' returns a value. The functions depend on each other's totals: DVIG feeds SEPD, SEPD and c_DAUS
' both write DAUS (whichever runs last wins), DAUS and DINCAP feed the IMSS, INFONAVIT and SAR
' provisions, and PERC sums whatever perception totals exist when it runs. They also share global
' state: gPARAMS02 settings and the tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION.
' Any exception is shown in a message box and swallowed, so totals written before the failure stay
' in the collection.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA_CV

    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DVIG to DiasTrabajados minus the absence days in DVAC, DIASC and DPXP, floored at zero.
    ''' Example: 15 worked days with DVAC 2, DIASC 1 and DPXP 0 gives DVIG 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDAT As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mDIASAUS As Double = 0.0
        Dim mDIASAUSPAG As Double = 0.0
        Try
            mDAT = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS

            ' A captured DVIG overrides the calculation, so Cap1 is copied as-is and none of the
            ' adjustments below apply.
            If mCON.Item("DVIG").Capturado = True Then
                mCON.Item("DVIG").Total = mCON.Item("DVIG").Cap1
                Exit Function
            End If

            mDIASAUS = mCON.Item("DVAC").Total + mCON.Item("DIASC").Total + mCON.Item("DPXP").Total
            ' This paid-absence sum is used only by the category check below; it never reduces
            ' DVIG itself.
            mDIASAUSPAG = mCON.Item("DIASF").Total + mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total

            mCON.Item("DVIG").Total = mDAT.DiasTrabajados - mDIASAUS
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Applies only when PagoVigencia is "NO" and the period category starts with "Q".
                ' If the paid absences exceed the worked days, DVIG is reset to the full
                ' DiasTrabajados instead of the subtraction. Example: 15 worked days and 16
                ' paid-absence days gives DVIG 15.
                If Mid(mPER.Categoria, 1, 1) = "Q" And mDIASAUSPAG > mDAT.DiasTrabajados Then mCON.Item("DVIG").Total = mDAT.DiasTrabajados
            End If
            ' The subtraction above can go negative when the absence days exceed DiasTrabajados.
            If mCON.Item("DVIG").Total < 0 Then mCON.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mDAT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes SEPD as one sixth of the day counts: Cap1 from DNOM and Total from DVIG, so DVIG 12
    ''' gives Total 2. It also rewrites DAUS, which replaces any value c_DAUS_DiasAusentismos set
    ''' earlier.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDAT As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mSEPD As Object
        Dim mDDESC As Integer = 0
        Try
            'parametros
            mDAT = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS
            'calculos
            If gPARAMS02.PagoVigencia = "NO" Then
                ' The PagoVigencia branch only sets mSEPD; the SEPD fields below always use DNOM
                ' for Cap1 and DVIG for Total.
                mSEPD = mCON.Item("DNOM").Total / 6
            Else
                mSEPD = mCON.Item("DVIG").Total / 6
            End If

            mCON.Item("SEPD").Cap1 = mCON.Item("DNOM").Total / 6
            mCON.Item("SEPD").Total = mCON.Item("DVIG").Total / 6

            ' When the period spans 7 days, both SEPD fields end up zero whatever the day counts
            ' are.
            If mPER.Dias = 7 Then
                mCON.Item("SEPD").Cap1 = 0
                mCON.Item("SEPD").Total = 0
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                ' With PagoVigencia "NO", DAUS is the sum of eight absence-day concepts. DINCAP is
                ' part of this sum, which is why c_PIMSP subtracts it back out to get the other
                ' absences.
                mCON.Item("DAUS").Total = mCON.Item("DIASF").Total + _
                                          mCON.Item("DINCAP").Total + _
                                          mCON.Item("DIASM").Total + _
                                          mCON.Item("DIAST").Total + _
                                          mCON.Item("DIASO").Total + _
                                          mCON.Item("DIASP").Total + _
                                          mCON.Item("DIASR").Total + _
                                          mCON.Item("DIASS").Total
            Else
                ' With PagoVigencia set to anything other than "NO", DAUS is fixed at 7 regardless
                ' of the recorded absences.
                mCON.Item("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mDAT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DAUS wins if Cap1 is nonzero or Capturado is set, so a deliberately captured 0
    ''' also sticks. Otherwise DAUS takes the worker's DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDAT As CLS_TRABAJADORc
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mDAT = mTRABAJADOR

            mCON = mCONCEPTOS

            If mCON.Item("DAUS").Cap1 <> 0 Or mCON.Item("DAUS").Capturado = True Then
                mCON.Item("DAUS").Total = mCON.Item("DAUS").Cap1
                Exit Function
            End If

            mCON.Item("DAUS").Total = mDAT.DiasAusentismo

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated inside the period; each matching row
    ''' adds one day to DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDIASPE As Integer
        Try
            Dim mDAT As CLS_TRABAJADORc
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim dtAusentismos As DataTable
            Dim drAusentismos() As DataRow
            Dim strSelect As String
            mDAT = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO
            dtAusentismos = mDAT.GetAusentismos

            If dtAusentismos IsNot Nothing Then
                ' Dates are written MM/dd/yyyy between # signs, the date literal form used in
                ' DataTable filter expressions; both period bounds are inclusive. If
                ' GetAusentismos returns Nothing, mDIASPE keeps its default of 0, so DPE is set to
                ' 0.
                strSelect = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('PE'))"
                drAusentismos = dtAusentismos.Select(strSelect)
                mDIASPE = drAusentismos.Length
            End If

            mCON.Item("DPE").Total = mDIASPE


        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC with no captured-value override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS

            mCON = mCONCEPTOS


            mCON.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same override rule as DAUS: a nonzero Cap1 or the Capturado flag beats the worker's
    ''' DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS


            If mCON.Item("DINCAP").Cap1 <> 0 Or mCON.Item("DINCAP").Capturado = True Then
                mCON.Item("DINCAP").Total = mCON.Item("DINCAP").Cap1
                Exit Function
            End If


            mCON.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the PIMSP provision as the sum of eight rate components, each a daily base times a
    ''' day count times a percentage. Rates come from the latest dbPORCIMSS row and the risk rate
    ''' from the worker's row in gdtREgPATRONALES. PROIV and PROCV also receive two of the pieces
    ''' separately.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPER As CLS_PERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mDAT As CLS_TRABAJADORc
            Dim mTempo As Double
            Dim mTempa As Double
            Dim ldr As DataRow
            Dim ldrs() As DataRow
            Dim mCAP As Double
            Dim mSMG As Double
            Dim mCFP As Double
            Dim mCPP As Double
            Dim mPDP As Double
            Dim mCRPP As Double
            Dim mIVP As Double
            Dim mGuardep As Double
            Dim mIVST As Double
            Dim mCVP As Double

            Dim mResultado_R As Double
            Dim mResultado_V As Double
            Dim mResultado_G As Double
            Dim mResultado_RT As Double

            Dim mRTP As Double
            Dim mIVPT As Double
            Dim mCVPT As Double
            Dim mAPINFT As Double
            Dim mAPINF As Double

            mPER = mPERIODO
            mCON = mCONCEPTOS
            mDAT = mTRABAJADOR

            ' The base is the daily UMA when the concept is flagged "SI", otherwise the minimum
            ' wage. It sets two thresholds: base 100 gives mSMG 2500 (25 times) and mTempa 300 (3
            ' times).
            mCAP = IIf(mCON("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mSMG = mCAP * 25
            mTempa = mCAP * 3

            Dim mDIASDELMES As Integer

            Dim mDIASCREDITO As Integer

            mDIASDELMES = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            mDIASCREDITO = 0

            ' Sorting by FECHA descending makes ldrs(0) the most recent rate row not later than
            ' now. With no such row every rate stays 0, so every component, and PIMSP, comes out
            ' 0.
            ldrs = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

            If ldrs.Length > 0 Then
                ldr = ldrs(0)

                mCFP = ldr("cfp")
                mCPP = ldr("cpp")
                mPDP = ldr("pdp")
                mCRPP = ldr("crpp")
                mIVP = ldr("ivp")
                mGuardep = ldr("guard")
                mIVST = ldr("ivst")

                ' Only retiro, cvp and APINF tolerate DBNull; a null in any of the other rate
                ' columns makes the conversion throw and lands in the catch.
                mAPINFT = IIf(Not IsDBNull(ldr("retiro")), ldr("retiro"), 0)
                mCVP = IIf(Not IsDBNull(ldr("cvp")), ldr("cvp"), 0)
                mAPINF = IIf(Not IsDBNull(ldr("APINF")), ldr("APINF"), 0)

            End If

            Dim mDF As Integer
            Dim mDI As Integer

            ' mDF holds absences other than incapacity, and mDI holds the incapacity days alone.
            mDF = mCON("DAUS").Total - mCON("DINCAP").Total
            mDI = mCON("DINCAP").Total

            ' If the worker has no matching row, the risk rate is 0 and the RT component vanishes.
            ldrs = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If ldrs.Length > 0 Then
                ldr = ldrs(0)
                mRTP = ldr("RIESGO_TRABAJO")
            Else
                mRTP = 0
            End If

            ' mDIASCREDITO stays 0 in this function, so this day factor is Dias minus incapacity.
            ' Example: Dias 15, DINCAP 1, base 100 and cfp 20 gives 100*14*0.20 = 280.
            mResultado_R = mCAP * (mPER.Dias + mDIASCREDITO - mDI) * (mCFP / 100)

            ' Only the part of the integrated salary above 3 times the base is charged. Example:
            ' 500 against 300 over 14 days at cpp 1 gives 200*14*0.01 = 28.
            If mTRABAJADOR.SueldoIntegrado > mTempa Then
                mResultado_V = (mTRABAJADOR.SueldoIntegrado - mTempa) * (mPER.Dias + mDIASCREDITO - mDI) * (mCPP / 100)
            Else
                mResultado_V = 0
            End If

            mResultado_G = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDIASCREDITO - mDI) * (mPDP / 100)

            Dim mResultado_IF As Double
            Dim mResultado_P As Double

            Dim mResultado_G_INV As Double

            mResultado_P = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDIASCREDITO - mDI) * (mCRPP / 100)

            ' From here on, RT, IF, IVPT and CVPT subtract both incapacity and other absences,
            ' whereas R, V, G and P above subtract only incapacity.
            mResultado_RT = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDIASCREDITO - (mDI + mDF)) * (mRTP / 100)

            ' At or above 25 times the base, the salary is replaced by the capped amount base
            ' times ivst, which limits the IF and CVPT charges.
            If mTRABAJADOR.SueldoIntegrado >= mSMG Then
                mResultado_IF = mCAP * mIVST * (mPER.Dias - (mDI + mDF)) * (mIVP / 100)
            Else
                mResultado_IF = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDIASCREDITO - (mDI + mDF)) * (mIVP / 100)
            End If

            mIVPT = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDIASCREDITO - (mDI + mDF)) * (mGuardep / 100)

            If mTRABAJADOR.SueldoIntegrado >= mSMG Then
                mCVPT = mCAP * mIVST * (mPER.Dias + mDIASCREDITO - (mDI + mDF)) * (mCVP / 100)
                mResultado_G_INV = mCAP * mIVST * (mCON("DNOM").Total + mCON("DPEND").Total + mDIASCREDITO) * (mAPINF / 100)
            Else

                mCVPT = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDIASCREDITO - (mDI + mDF)) * (mCVP / 100)
                mResultado_G_INV = mTRABAJADOR.SueldoIntegrado * (mCON("DNOM").Total + mCON("DPEND").Total + mDIASCREDITO) * (mAPINF / 100)
            End If

            ' PIMSP adds R, V, G, P, RT, IF, IVPT and CVPT; mResultado_G_INV and mAPINFT do not
            ' enter the total.
            mCON("PROIV").Total = mResultado_IF
            mCON("PROCV").Total = mCVPT

            mCON("PIMSP").Total = mResultado_R + mResultado_V + mResultado_G + mResultado_P + mResultado_RT + mResultado_IF + mIVPT + mCVPT

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PINFP is 5% of integrated salary times payable days. Example: salary 400, Dias 15, no credit
    ''' day and DAUS 1 gives 400*14*0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDAT As CLS_TRABAJADORc
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mDAUS As Integer



            mDAT = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO

            Dim mDIASDELMES As Integer

            Dim mDIASCREDITO As Integer

            mDIASDELMES = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            mDIASCREDITO = 0

            ' Adds one credit day only when all five conditions hold: the month of the period
            ' start has 31 days, the category starts with "Q", the period ends the month, the
            ' worker type starts with "C", and PagoConfianza is on. AGUI, PVAC and SAR apply the
            ' same test.
            If mDIASDELMES = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mDAT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mDIASCREDITO = 1
            End If

            ' DAUS is stored in an Integer, so a fractional total is rounded before it is
            ' subtracted.
            mDAUS = mCON.Item("DAUS").Total

            mCON.Item("PINFP").Total = mDAT.SueldoIntegrado * (mPER.Dias + mDIASCREDITO - mDAUS) * 0.05


        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the aguinaldo as dias_aguinaldo/365 times paid days (DNOM + DPEND) times
    ''' SueldoDiario; no credit day is added here.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mDT_D As DataRow()
            Dim mTIP_INTEGRA As Integer
            Dim intDiasOfAguinaldo As Integer
            Dim sglAguinaldo As Double

            mCON = mCONCEPTOS

            ' DateDiff by year counts calendar-year boundaries, so a hire late in one year and a
            ' period ending early in the next already gives seniority 2. The seniority is a
            ' 1-based key into the antiguedad column.
            intDiasOfAguinaldo = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mDT_D = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & (mTRABAJADOR.TipoTrabajador.Trim) & "' AND antiguedad = '" & (intDiasOfAguinaldo) & "'")
            ' When no row matches the worker type and seniority, sglAguinaldo stays 0, so PROAG is
            ' set to 0.
            If mDT_D.Length > 0 Then
                mTIP_INTEGRA = mDT_D(0)("dias_aguinaldo")
                ' Example: 15 aguinaldo days, DNOM 15, DPEND 0 and daily salary 365 gives
                ' 15/365*15*365 = 225.
                sglAguinaldo = mTIP_INTEGRA / 365 * (mCON("DNOM").Total + mCON("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCON("PROAG").Total = sglAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same formula as PROAG but writes AGUI and can add the credit day. In the example
    ''' above, the credit day makes it 15/365*16*365 = 240.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mTRA As CLS_TRABAJADORc
            Dim mDT_D As DataRow()
            Dim mTIP_INTEGRA As Integer
            Dim intDiasOfAguinaldo As Integer
            Dim sglAguinaldo As Double

            Dim mDIASDELMES As Integer

            Dim mSumarTrabajador As Integer

            mCON = mCONCEPTOS
            mPER = mPERIODO
            mTRA = mTRABAJADOR


            mDIASDELMES = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            mSumarTrabajador = 0

            If mDIASDELMES = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mSumarTrabajador = 1
            End If


            intDiasOfAguinaldo = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mDT_D = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & (mTRABAJADOR.TipoTrabajador.Trim) & "' AND antiguedad = '" & (intDiasOfAguinaldo) & "'")
            If mDT_D.Length > 0 Then
                mTIP_INTEGRA = mDT_D(0)("dias_aguinaldo")
                sglAguinaldo = mTIP_INTEGRA / 365 * (mCON.Item("DNOM").Total + mCON.Item("DPEND").Total + mSumarTrabajador) * mTRABAJADOR.SueldoDiario
            End If
            mCON.Item("AGUI").Total = sglAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup and credit-day rule as AGUI, but takes dias_vacaciones from the row and
    ''' writes PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mTRA As CLS_TRABAJADORc
            Dim mDT_D As DataRow()
            Dim mTIP_INTEGRA As Integer
            Dim intDiasOfAguinaldo As Integer
            Dim sglAguinaldo As Double

            Dim mDIASDELMES As Integer

            Dim mSumarTrabajador As Integer

            mCON = mCONCEPTOS
            mPER = mPERIODO
            mTRA = mTRABAJADOR

            mDIASDELMES = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            mSumarTrabajador = 0

            If mDIASDELMES = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mSumarTrabajador = 1
            End If


            intDiasOfAguinaldo = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mDT_D = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & (mTRABAJADOR.TipoTrabajador.Trim) & "' AND antiguedad = '" & (intDiasOfAguinaldo) & "'")
            If mDT_D.Length > 0 Then
                mTIP_INTEGRA = mDT_D(0)("dias_vacaciones")
                sglAguinaldo = mTIP_INTEGRA / 365 * (mCON("DNOM").Total + mCON("DPEND").Total + mSumarTrabajador) * mTRABAJADOR.SueldoDiario
            End If
            mCON("PVAC").Total = sglAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROPV is the vacation-day share times the vacation premium percentage, with no credit day.
    ''' Example: 12 days, 15 paid days, daily salary 365 and a 25% premium gives 12/365*15*365*0.25
    ''' = 45.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mDT_D As DataRow()
            Dim mTIP_INTEGRA As Integer
            Dim mPrima_v As Double
            Dim intDiasOfAguinaldo As Integer
            Dim sglAguinaldo As Double

            mCON = mCONCEPTOS

            intDiasOfAguinaldo = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mDT_D = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & (mTRABAJADOR.TipoTrabajador.Trim) & "' AND antiguedad = '" & (intDiasOfAguinaldo) & "'")
            If mDT_D.Length > 0 Then
                mTIP_INTEGRA = mDT_D(0)("dias_vacaciones")
                mPrima_v = mDT_D(0)("porcentaje_prima")
                sglAguinaldo = mTIP_INTEGRA / 365 * ((mCON("DNOM").Total + mCON("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (mPrima_v / 100)
            End If
            mCON("PROPV").Total = sglAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR is 2% of integrated salary times (Dias plus credit day minus DAUS), the same day factor
    ''' that PINFP uses.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mDAT As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim mDAUS As Double
            Dim mSAR As Double
            Dim mDAUSTotal As Integer

            Dim mDIASDELMES As Integer

            Dim mSumarTrabajador As Integer

            mCON = mCONCEPTOS
            mDAT = mTRABAJADOR
            mPER = mPERIODO


            mDIASDELMES = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            mSumarTrabajador = 0

            If mDIASDELMES = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mDAT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mSumarTrabajador = 1
            End If

            mDAUSTotal = mCON.Item("DAUS").Total
            mDAUS = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mSumarTrabajador - mDAUSTotal) * 0.02
            mCON.Item("SAR").Total = mDAUS

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to a flat 210 only for active workers of type "SAB" in company "003", branch
    ''' "043". For everyone else AYDE is left untouched, so any existing Total stays.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cons As CLS_COLLECTION_CONCEPTOS
            Dim trab As CLS_TRABAJADORc
            Dim mAYDE As Double

            cons = mCONCEPTOS
            trab = mTRABAJADOR


            If trab.Activo Then

                If trab.TipoTrabajador.Trim = "SAB" Then

                    If trab.ClaveCompania.Trim = "003" And trab.ClaveSucursal.Trim = "043" Then


                        cons.Item("AYDE").Total = 210

                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets PERC and NOGR and rebuilds them from every concept, so it must run after all
    ''' perception totals are final. A perception that both totalizes and has class AJUSTE is
    ''' counted in both sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_CONCEPTO

            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each mCON In mCONCEPTOS
                If mCON.TipoConcepto.Trim = "P" And mCON.Totaliza = True Then mCONCEPTOS.Item("PERC").Total += mCON.Total
                If mCON.TipoConcepto.Trim = "P" And mCON.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS.Item("NOGR").Total += mCON.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function


End Class
