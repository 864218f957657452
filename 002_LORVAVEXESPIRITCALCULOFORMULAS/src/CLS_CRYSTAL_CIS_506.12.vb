' Payroll formula routines that each read concept totals from a shared concept collection, keyed
' by short codes such as "DNOM", "DAUS" or "DINCAP", and write their result into another concept's
' Total. The function return value is never set, so results reach the caller only through the
' concept objects. Several routines read totals written by others: the IMSS, INFONAVIT and SAR
' provisions read DAUS and DINCAP, and PERC and DEDU sum every concept present, so the call order
' decides what each sees. Rates and factors come from global tables and parameters (gPARAMS02,
' dbPORCIMSS, gdtREgPATRONALES, dbTIPOSINTEGRACION). An exception is only shown in a message box,
' and totals already assigned before it stay in place.
Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO


    '@1
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets the seventh-day concept SEPD and the absence-day total DAUS from the period's day
        ' totals.
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim mIMPORTE As Double
        Dim mSEPTIMO_DIA As Object
        Dim mCLAVE_TRABAJADOR As String
        Dim mTerminoRelLab As Integer = 0
        Try


            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                mSEPTIMO_DIA = xCONCEPTOS.Item("DNOM").Total / 6
            Else
                mSEPTIMO_DIA = xCONCEPTOS.Item("DVIG").Total / 6
            End If

            ' Cap1 is always based on DNOM and Total always on DVIG, whatever PagoVigencia says;
            ' with 12 DNOM days Cap1 becomes 2.
            xCONCEPTOS.Item("SEPD").Cap1 = xCONCEPTOS.Item("DNOM").Total / 6
            xCONCEPTOS.Item("SEPD").Total = xCONCEPTOS.Item("DVIG").Total / 6

            ' A seven-day period carries no separate seventh-day amount, so both values are
            ' cleared even after being set above.
            If xPERIODO.Dias = 7 Then
                xCONCEPTOS.Item("SEPD").Cap1 = 0
                xCONCEPTOS.Item("SEPD").Total = 0
            End If

            ' With PagoVigencia "NO", DAUS is the sum of eight day-type concepts. With any other
            ' value it is fixed at 7. c_DAUS_DiasAusentismos also assigns DAUS.Total, so whichever
            ' of the two runs later decides the value.
            If gPARAMS02.PagoVigencia = "NO" Then
                xCONCEPTOS.Item("DAUS").Total = xCONCEPTOS.Item("DIASF").Total + xCONCEPTOS.Item("DINCAP").Total + xCONCEPTOS.Item("DIASM").Total + xCONCEPTOS.Item("DIAST").Total + xCONCEPTOS.Item("DIASO").Total + xCONCEPTOS.Item("DIASP").Total + xCONCEPTOS.Item("DIASR").Total + xCONCEPTOS.Item("DIASS").Total
            Else
                xCONCEPTOS.Item("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '@2
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured value wins over the worker's own count. Testing Capturado as well as Cap1
            ' lets a deliberately captured zero override a nonzero DiasAusentismo.
            If xCONCEPTOS("DAUS").Cap1 <> 0 Or xCONCEPTOS("DAUS").Capturado = True Then
                xCONCEPTOS("DAUS").Total = xCONCEPTOS("DAUS").Cap1
            Else
                xCONCEPTOS("DAUS").Total = xTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    '@3
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xPERIODO As CLS_PERIODO = mPERIODO

            ' Counts special-permission absences inside the period; with no absence table DPE is
            ' still written, as 0.
            Dim xAUSENTISMOS As DataTable = xTRABAJADOR.GetAusentismos
            Dim xFILTRO As String
            Dim xROWS() As DataRow
            Dim TOTAL As Integer

            If xAUSENTISMOS IsNot Nothing Then

                ' DataTable expression with inclusive date bounds in #MM/dd/yyyy# literals and
                ' only type 'PE'. Each matching row counts as one day, so two PE rows on the same
                ' date give 2.
                xFILTRO = "(" &
                "fecha_ausentismo>=#" & Format(xPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (" &
                "fecha_ausentismo<=#" & Format(xPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (" &
                "tipo_ausentismo IN ('PE'))"

                xROWS = xAUSENTISMOS.Select(xFILTRO)
                TOTAL = xROWS.Length

            End If
            xCONCEPTOS("DPE").Total = TOTAL
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    '@4
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Copies the worker's rest days straight into DDESC, with no captured override, unlike
            ' DAUS and DINCAP.
            xCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    '@5
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same precedence as DAUS: a nonzero or captured Cap1 replaces the worker's incapacity
            ' days.
            If xCONCEPTOS("DINCAP").Cap1 <> 0 Or xCONCEPTOS("DINCAP").Capturado = True Then
                xCONCEPTOS("DINCAP").Total = xCONCEPTOS("DINCAP").Cap1
            Else
                xCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    '@6
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' Base daily amount is the UMA when the PIMSP concept has AplicaUma "SI", otherwise
            ' the minimum wage. With a base of 100, the two thresholds below are 2500 and 300.
            Dim mSTVIMEX As Double = IIf(xCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSMVIM As Double = mSTVIMEX * 25
            Dim mVSSIPF As Double = mSTVIMEX * 3

            Dim mYEAR As Integer = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
            Dim mDIAS_SIMSS As Integer = 0

            Dim mPORCIMSS As DataRow
            Dim mROWS_PORCIMSS() As DataRow
            Dim mPATRONALES As DataRow
            Dim mROWS_PATRONALES() As DataRow
            Dim mCFP As Double
            Dim mCPP As Double
            Dim mPDP As Double
            Dim mCRPP As Double

            Dim mIMSS As Double
            Dim mINFONAVIT As Double

            Dim mIVP As Double
            Dim mGUARDERIA As Double
            Dim mIVST As Double
            Dim mRETIRO As Double
            Dim mCVP As Double

            Dim mAPINFO As Double

            Dim mDIAS1 As Integer
            Dim mDIAS2 As Integer


            Dim mIMSS1 As Double
            Dim mIMSS2 As Double
            Dim mIMSS3 As Double
            Dim mIMSS4 As Double
            Dim mIMSSP As Double

            Dim mRIESGO As Double


            Dim mONETARIO_GUARDERIA As Double

            Dim mIMSSP_Cuota_Fija_Patron As Double
            Dim mIMSSP_RETIRO_Patron As Double


            '============================================================================
            mROWS_PORCIMSS = dbPORCIMSS.Select("FECHA<=#" & xPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' Uses the newest rate row dated no later than the period's start. With no rows every rate stays 0
            ' and all provisions come out 0. Only retiro, cvp and APINF are mapped from DBNull to
            ' 0.
            If mROWS_PORCIMSS.Length > 0 Then

                mPORCIMSS = mROWS_PORCIMSS(0)

                mCFP = mPORCIMSS.Item("cfp")
                mCPP = mPORCIMSS.Item("cpp")
                mPDP = mPORCIMSS.Item("pdp")
                mCRPP = mPORCIMSS.Item("crpp")

                mIVP = mPORCIMSS.Item("ivp")
                mGUARDERIA = mPORCIMSS.Item("guard")
                mIVST = mPORCIMSS.Item("ivst")

                mRETIRO = IIf(IsDBNull(mPORCIMSS.Item("retiro")) = False, mPORCIMSS.Item("retiro"), 0)
                mCVP = IIf(IsDBNull(mPORCIMSS.Item("cvp")) = False, mPORCIMSS.Item("cvp"), 0)

                mAPINFO = IIf(IsDBNull(mPORCIMSS.Item("APINF")) = False, mPORCIMSS.Item("APINF"), 0)

            End If

            ' mDIAS1 is absences other than incapacity and mDIAS2 is incapacity, so together they
            ' equal DAUS. With 15 period days, DAUS 3 and DINCAP 1, the EyME terms use 14 days and
            ' the risk, INFONAVIT, nursery and CV terms use 12.
            mDIAS1 = xCONCEPTOS("DAUS").Total - xCONCEPTOS("DINCAP").Total
            mDIAS2 = xCONCEPTOS("DINCAP").Total

            '--------------------------------------------------------------------------------------------
            mROWS_PATRONALES = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If mROWS_PATRONALES.Length > 0 Then
                mPATRONALES = mROWS_PATRONALES(0)
                mRIESGO = mPATRONALES.Item("RIESGO_TRABAJO")
            Else
                mRIESGO = 0
            End If
            '-------------------------------------------------------------------------------------------

            'EyME Cuota fija
            mIMSS1 = mSTVIMEX * (xPERIODO.Dias + mDIAS_SIMSS - mDIAS2) * (mCFP / 100)

            'EXCEDENTE
            If mTRABAJADOR.SueldoIntegrado > mVSSIPF Then
                mIMSS2 = (mTRABAJADOR.SueldoIntegrado - mVSSIPF) * (xPERIODO.Dias + mDIAS_SIMSS - mDIAS2) * (mCPP / 100)

            Else
                mIMSS2 = 0
            End If
            'Prestaciones en dinero
            mIMSS3 = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + mDIAS_SIMSS - mDIAS2) * (mPDP / 100)

            'Gastos medicos pensionados
            mIMSS4 = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + mDIAS_SIMSS - mDIAS2) * (mCRPP / 100)

            ' Work-risk premium excludes all absence days, incapacity included.
            mIMSSP = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + mDIAS_SIMSS - (mDIAS2 + mDIAS1)) * (mRIESGO / 100)


            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'INFONAVIT

            If mTRABAJADOR.SueldoIntegrado >= mSMVIM Then
                mINFONAVIT = (mSTVIMEX * mIVST) * (xPERIODO.Dias - (mDIAS2 + mDIAS1)) * (mIVP / 100)

            Else

                mINFONAVIT = (mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + mDIAS_SIMSS - (mDIAS2 + mDIAS1)) * (mIVP / 100))

            End If

            ' Nursery contribution on the integrated salary for days net of all absences.
            mONETARIO_GUARDERIA = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + mDIAS_SIMSS - (mDIAS2 + mDIAS1)) * (mGUARDERIA / 100)
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            ' EyME Cuota fija patronal
            If mTRABAJADOR.SueldoIntegrado >= mSMVIM Then
                mIMSSP_Cuota_Fija_Patron = ((mSTVIMEX * mIVST) * (xPERIODO.Dias + mDIAS_SIMSS - (mDIAS2 + mDIAS1)) * (mCVP / 100))
                mIMSSP_RETIRO_Patron = ((mSTVIMEX * mIVST) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total + mDIAS_SIMSS) * (mAPINFO / 100))
            Else
                mIMSSP_Cuota_Fija_Patron = (mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + mDIAS_SIMSS - (mDIAS2 + mDIAS1)) * (mCVP / 100))
                mIMSSP_RETIRO_Patron = ((mTRABAJADOR.SueldoIntegrado * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total + mDIAS_SIMSS)) * (mAPINFO / 100))
            End If


            ' INFONAVIT and the cvp amount are stored in their own concepts and are also part of
            ' the PIMSP sum below.
            xCONCEPTOS("PROIV").Total = mINFONAVIT
            xCONCEPTOS("PROCV").Total = mIMSSP_Cuota_Fija_Patron

            ' PIMSP adds eight terms: four EyME parts, INFONAVIT, nursery, work risk and the cvp
            ' amount.
            xCONCEPTOS("PIMSP").Total = mIMSS1 + mIMSS2 + mIMSS3 + mIMSS4 + mINFONAVIT + mONETARIO_GUARDERIA + mIMSSP + mIMSSP_Cuota_Fija_Patron

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


    '@7
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim mDIASAUS As Integer
            ' Days in the month of the period's start date, used only for the 31-day test.
            Dim mYEAR As Integer = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
            Dim mINTEGRACION As Integer = 0
            ' Adds one day only when all five hold: the month has 31 days, the category starts
            ' with "Q", the period closes the month, the worker type starts with "C", and
            ' PagoConfianza is on.
            If mYEAR = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin = True And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mINTEGRACION = 1
            End If
            mDIASAUS = xCONCEPTOS("DAUS").Total
            ' Five percent of integrated salary over net days. With salary 500, 15 period days,
            ' the extra day and DAUS 2, that is 500 × 14 × 0.05 = 350.
            xCONCEPTOS("PINFP").Total = (xTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + mINTEGRACION - mDIASAUS)) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    '@8
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Completed years plus one. A December hire in a period ending the next January
            ' gets 0 + 1 = 1.
            Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Factor row is chosen by worker type and seniority year; antiguedad is compared as a
            ' quoted string. With no matching row the total stays 0 and PROAG is set to 0.
            Dim mROWS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            Dim mDIAS As Integer
            Dim mTOTAL As Double
            If mROWS.Length > 0 Then
                mDIAS = mROWS(0).Item("dias_aguinaldo")
                ' Bonus days are prorated over 365 on worked plus pending days: 15 bonus days, 15
                ' days worked and a daily wage of 300 give about 184.93.
                mTOTAL = (((mDIAS / 365) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario)
            End If
            xCONCEPTOS("PROAG").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    '@8.1
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim mYEAR As Integer = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
            Dim mINTEGRACION As Integer = 0
            ' Same one-day integration test used by the INFONAVIT and SAR provisions.
            If mYEAR = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin = True And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mINTEGRACION = 1
            End If

            ' Same seniority and factor lookup as PROAG; with no row AGUI is written as 0.
            Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mROWS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            Dim mDIAS As Integer
            Dim mTOTAL As Double
            If mROWS.Length > 0 Then
                mDIAS = mROWS(0).Item("dias_aguinaldo")
                ' Differs from PROAG only by the integration day added to DNOM plus DPEND.
                mTOTAL = (((mDIAS / 365) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total + mINTEGRACION)) * mTRABAJADOR.SueldoDiario)
            End If
            xCONCEPTOS("AGUI").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    '@8.2
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim mYEAR As Integer = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
            Dim mINTEGRACION As Integer = 0
            ' Same one-day integration test as the bonus provision.
            If mYEAR = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin = True And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mINTEGRACION = 1
            End If

            Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Same factor row lookup; here the vacation-days column is read instead of the bonus
            ' days.
            Dim mROWS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            Dim mDIAS As Integer
            Dim mTOTAL As Double
            If mROWS.Length > 0 Then
                mDIAS = mROWS(0).Item("dias_vacaciones")
                ' Vacation days prorated over 365 on worked, pending and integration days, times
                ' the daily wage.
                mTOTAL = (((mDIAS / 365) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total + mINTEGRACION)) * mTRABAJADOR.SueldoDiario)
            End If
            xCONCEPTOS("PVAC").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    '@9
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Same lookup as the vacation provision, with no integration day, reading both
            ' vacation days and the premium percentage.
            Dim mROWS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            Dim mDIAS As Integer
            Dim mTOTAL As Double
            Dim mPORCENTAJE_ As Double
            If mROWS.Length > 0 Then
                mDIAS = mROWS(0).Item("dias_vacaciones")
                mPORCENTAJE_ = mROWS(0).Item("porcentaje_prima")
                ' Prorated vacation pay times the premium percentage: 12 days, 15 days worked, a
                ' wage of 300 and 25 percent give about 36.99.
                mTOTAL = (((mDIAS / 365) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (mPORCENTAJE_ / 100))
            End If
            xCONCEPTOS("PROPV").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    '@10
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim mYEAR As Integer = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
            Dim mINTEGRACION As Integer = 0

            ' Same one-day integration test as the INFONAVIT provision.
            If mYEAR = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin = True And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mINTEGRACION = 1
            End If

            Dim mDIASAUS As Integer
            Dim mTOTAL As Double

            mDIASAUS = xCONCEPTOS("DAUS").Total

            ' Two percent of integrated salary over net days: salary 500, 15 days, no extra day
            ' and DAUS 0 give 150.
            mTOTAL = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + mINTEGRACION - mDIASAUS) * 0.02
            xCONCEPTOS("SAR").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    '@11
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mIMPORTE As Double

            ' Fixed amount of 210 is set only for active workers of type "SAB" in company "003"
            ' and branch "043". For everyone else AYDE is left untouched and keeps whatever total
            ' it already had.
            If xTRABAJADOR.Activo = True Then
                If xTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If xTRABAJADOR.ClaveCompania.Trim = "003" And xTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        xCONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    '@12
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTO As CLS_CONCEPTO

            ' Both accumulators are reset first, so calling this again does not add onto an
            ' earlier sum.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each xCONCEPTO In mCONCEPTOS
                ' Gross perceptions add every perception concept flagged Totaliza.
                If xCONCEPTO.TipoConcepto.Trim = "P" And xCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += xCONCEPTO.Total
                End If

                ' NOGR adds perception concepts of class "AJUSTE" whether or not Totaliza is set,
                ' so one concept can be counted in both sums.
                If xCONCEPTO.TipoConcepto.Trim = "P" And xCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += xCONCEPTO.Total
                End If


            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    '@13
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTO As CLS_CONCEPTO

            ' The reset keeps repeated calls from accumulating.
            mCONCEPTOS("DEDU").Total = 0 'SUMA LOS CONCEPTOS TIPO Deducc y TOTALISAN
            For Each xCONCEPTO In mCONCEPTOS
                ' Only deduction concepts flagged Totaliza are added; others are skipped.
                If xCONCEPTO.TipoConcepto.Trim = "D" And xCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += xCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


End Class
