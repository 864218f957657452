' Computes a worker's employer provisions for one payroll period (IMSS quotas, INFONAVIT, SAR,
' year-end bonus, vacations and vacation premium), the pay-side sums, and the net amount per
' payment method. Every result is written into the Total of a concept in the
' CLS_COLLECTION_CONCEPTOS collection, keyed by a string code. Rates come from MOD_TABLAS and
' gPARAMS02, and day counts come from concepts filled earlier, such as DAUS, DINCAP, DNOM, SEPD
' and DPEND. c_CHEQ_NOMINA_ELECTRONICA2_ reads PERC and DEDU, so c_PERC_PERCEPCIONES_ and
' c_DEDU_DEDUCCIONES_ must run before it. Each routine catches its own exception and shows it in a
' message box, and totals written before the failure keep their new values.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_ZENROZO : Implements I_FORMULARIO

#Region "500-FUNCIONES PROVISION"

    ''' <summary>
    ''' Stores eight employer IMSS quota parts summed in PIMSP, and also stores the invalidity part
    ''' in PROIV and the retirement part in PROCV. Each part is a daily base times a day count times
    ''' a percent rate. Example: SalarioMinimoDf 100, SueldoIntegrado 400, Dias 15, CalSue 0, DINCAP
    ''' 0 and cfp 20 give a fixed quota of 100*15*0.20 = 300. With cpp 1 the excedente is
    ''' (400-300)*15*0.01 = 15.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim O_DIFERENCIA As Integer
            Dim DI_DIF As Integer           'dias incapacidad diferencia

            Dim gdCF_PORC_PATRON As Double          'CUOTA FIJA PATRON
            Dim gdE_PORC_PATRON As Double           'EXCEDENTE PATRON
            Dim gdPD_PORC_PATRON As Double          'PRESTACIONES EN DINERO PATRON
            Dim gdGMP_PORC_PATRON As Double         'GASTO MEDICO PENSIONADOS
            Dim gdRT_PORC_PATRON As Double          'RIESGO DE TRABAJO
            Dim gdIV_PORC_PATRON As Double          'INVALIDEZ Y VIDA
            Dim gdMATERNIDAD_PORC_PATRON As Double
            Dim gdGUARDES_PORC_PATRON As Double     'GUARDERIAS PRESTACIONES SOCIALES
            Dim gdCV_PORC As Double                 'CESANTÍA Y VEJEZ
            Dim gdAPINF As Double                   'APORTACIÓN INFONAVIT
            Dim gdINFONAV_TASA_PORC As Double
            Dim APORTACION_INFONAV As Double

            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO

            Dim CalSue As Integer

            'obtiene los valores de dias para el periodo
            Dim SU_COTI As Double
            Dim SU_COTI_25 As Double
            Dim SU_COTI_3 As Double
            ' The three-times value sets where the excedente starts. The 25-times value switches
            ' the IV, CV and INFONAVIT parts from the integrated salary to a base built from the
            ' minimum wage.
            SU_COTI = gPARAMS02.SalarioMinimoDf
            SU_COTI_25 = SU_COTI * 25
            SU_COTI_3 = SU_COTI * 3

            ' Adds one day when the period category starts with "S" and none for any other
            ' category. An empty category also gives 0.
            CalSue = IIf(Mid(gPERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim DM As Integer = DateTime.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))

            Dim DF_FALT As Integer          'dias faltas

            ' DF_FALT stays 0 in this function, so each day count below is Dias plus CalSue minus
            ' the deducted days.
            DF_FALT = 0

            Dim rGPrInfonavit() As DataRow
            Dim dr2 As DataRow


            ' The rate row is the newest one dated on or before the start of the period. If
            ' no row matches, every rate stays 0 and all quotas except risk come out 0.
            rGPrInfonavit = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & gPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

            If rGPrInfonavit.Length > 0 Then
                dr2 = rGPrInfonavit(0)
                gdCF_PORC_PATRON = dr2.Item("cfp")
                gdE_PORC_PATRON = dr2.Item("cpp")
                gdPD_PORC_PATRON = dr2.Item("pdp")
                gdGMP_PORC_PATRON = dr2.Item("crpp")
                gdIV_PORC_PATRON = dr2.Item("ivp")
                gdGUARDES_PORC_PATRON = dr2.Item("guard")
                gdMATERNIDAD_PORC_PATRON = dr2.Item("ivst")
                ' Only retiro, cvp and APINF fall back to 0 on DBNull. A DBNull in any of the
                ' first seven columns raises an exception, which the Catch below reports.
                gdINFONAV_TASA_PORC = IIf(Not IsDBNull(dr2.Item("retiro")), dr2.Item("retiro"), 0)
                gdCV_PORC = IIf(Not IsDBNull(dr2.Item("cvp")), dr2.Item("cvp"), 0)
                gdAPINF = IIf(Not IsDBNull(dr2.Item("APINF")), dr2.Item("APINF"), 0)
            End If

            ' O_DIFERENCIA is DAUS minus DINCAP, so DINCAP + O_DIFERENCIA equals DAUS. The risk,
            ' IV, guarderías and CV parts therefore drop every absence day, while the fixed,
            ' excedente, PD and GMP parts drop only disability days. Example: DAUS 3 and DINCAP 1
            ' subtract 1 day from the first group and 3 from the second.
            O_DIFERENCIA = gCONCEPTOS.Item("DAUS").Total - gCONCEPTOS.Item("DINCAP").Total
            DI_DIF = gCONCEPTOS.Item("DINCAP").Total

            ' Single quotes in the worker key are doubled to keep the filter literal closed. Only
            ' the first matching row is read, and with no row the risk rate is 0.
            Dim rEgMG() As DataRow = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")

            If rEgMG.Length > 0 Then
                Dim dr As DataRow = rEgMG(0)
                gdRT_PORC_PATRON = dr.Item("RIESGO_TRABAJO")
            Else
                gdRT_PORC_PATRON = 0
            End If


            Dim CF_PATRON_PO As Double          'CUOTA FIJA PATRON
            Dim MAS_SU_COTI_3 As Double         'EXCEDENTE PATRON
            Dim PD_PATRON_PO As Double          'PRESTACIONES EN DINERO PATRON
            Dim GMP_PATRON_PO As Double         'GASTO MEDICO PENSIONADOS 
            Dim RT_PATRON As Double             'RIESGO DE TRABAJO
            Dim MA_PATRON_PO As Double          'INVALIDEZ Y VIDA
            Dim IV_GSP_PATRON As Double         'GUARDERIAS PRESTACIONES SOCIALES
            Dim RETIRO_PATRON As Double         'CESANTÍA Y VEJEZ

            ' The fixed quota uses the minimum wage as its base for every worker, not the worker's
            ' salary.
            CF_PATRON_PO = SU_COTI * (gPERIODO.Dias + CalSue + DF_FALT - DI_DIF) * (gdCF_PORC_PATRON / 100)

            ' The comparison is strict, so a salary exactly three minimum wages yields an
            ' excedente of 0.
            If mTRABAJADOR.SueldoIntegrado > SU_COTI_3 Then
                MAS_SU_COTI_3 = (mTRABAJADOR.SueldoIntegrado - SU_COTI_3) * (gPERIODO.Dias + CalSue + DF_FALT - DI_DIF) * (gdE_PORC_PATRON / 100)
            Else
                MAS_SU_COTI_3 = 0
            End If

            PD_PATRON_PO = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + CalSue + DF_FALT - DI_DIF) * (gdPD_PORC_PATRON / 100)
            GMP_PATRON_PO = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + CalSue + DF_FALT - DI_DIF) * (gdGMP_PORC_PATRON / 100)
            RT_PATRON = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + CalSue + DF_FALT - (DI_DIF + O_DIFERENCIA)) * (gdRT_PORC_PATRON / 100)

            ' At or above 25 minimum wages the base becomes SU_COTI times the ivst column value
            ' instead of SueldoIntegrado. This branch also leaves DF_FALT out of its day count,
            ' which is 0 here anyway.
            If mTRABAJADOR.SueldoIntegrado >= SU_COTI_25 Then
                MA_PATRON_PO = SU_COTI * gdMATERNIDAD_PORC_PATRON * (gPERIODO.Dias + CalSue - (DI_DIF + O_DIFERENCIA)) * (gdIV_PORC_PATRON / 100)
            Else
                MA_PATRON_PO = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + CalSue + DF_FALT - (DI_DIF + O_DIFERENCIA)) * (gdIV_PORC_PATRON / 100)
            End If

            IV_GSP_PATRON = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + CalSue + DF_FALT - (DI_DIF + O_DIFERENCIA)) * (gdGUARDES_PORC_PATRON / 100)


            ' The same 25-times switch applies to CV and INFONAVIT. The INFONAVIT day count comes
            ' from the DNOM, SEPD and DPEND totals instead of the period days.
            If mTRABAJADOR.SueldoIntegrado >= SU_COTI_25 Then
                RETIRO_PATRON = SU_COTI * gdMATERNIDAD_PORC_PATRON * (gPERIODO.Dias + CalSue + DF_FALT - (DI_DIF + O_DIFERENCIA)) * (gdCV_PORC / 100)
                APORTACION_INFONAV = SU_COTI * gdMATERNIDAD_PORC_PATRON * (gCONCEPTOS.Item("DNOM").Total + gCONCEPTOS.Item("SEPD").Total + gCONCEPTOS.Item("DPEND").Total + DF_FALT)
                APORTACION_INFONAV = APORTACION_INFONAV * (gdAPINF / 100)

            Else
                RETIRO_PATRON = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + CalSue + DF_FALT - (DI_DIF + O_DIFERENCIA)) * (gdCV_PORC / 100)
                APORTACION_INFONAV = mTRABAJADOR.SueldoIntegrado * (gCONCEPTOS.Item("DNOM").Total + gCONCEPTOS.Item("SEPD").Total + gCONCEPTOS.Item("DPEND").Total + DF_FALT)
                APORTACION_INFONAV = APORTACION_INFONAV * (gdAPINF / 100)
            End If

            ' PROIV and PROCV hold the same values that also go into the PIMSP sum below.
            gCONCEPTOS.Item("PROIV").Total = MA_PATRON_PO
            gCONCEPTOS.Item("PROCV").Total = RETIRO_PATRON

            gCONCEPTOS.Item("PIMSP").Total = CF_PATRON_PO + MAS_SU_COTI_3 + PD_PATRON_PO + GMP_PATRON_PO + RT_PATRON + MA_PATRON_PO + IV_GSP_PATRON + RETIRO_PATRON
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PINFP is SueldoIntegrado * (Dias + CalSue + C_CONFIANZA - DAUS) * 0.05. Example: 400 * (15 +
    ''' 0 + 1 - 2) * 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim DM As Integer
            Dim C_CONFIANZA As Integer
            Dim DF_FAL As Integer

            Dim CalSue As Integer
            CalSue = IIf(Mid(gPERIODO.Categoria, 1, 1) = "S", 1, 0)
            DM = DateTime.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))
            C_CONFIANZA = 0
            ' One extra day is added only when all of these hold: the start month has 31 days, the
            ' category starts with "Q", the period is month-end, the worker type starts with "C",
            ' and PagoConfianza is on. And does not short-circuit, so every operand is evaluated,
            ' including the Trim on TipoTrabajador.
            If DM = 31 And Mid(gPERIODO.Categoria, 1, 1) = "Q" And gPERIODO.IsMesFin = True And Mid(gTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                C_CONFIANZA = 1
            End If

            DF_FAL = gCONCEPTOS.Item("DAUS").Total
            gCONCEPTOS.Item("PINFP").Total = (gTRABAJADOR.SueldoIntegrado * ((gPERIODO.Dias + CalSue + C_CONFIANZA) - DF_FAL)) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' AGUI is dias_aguinaldo/365 * (DNOM + SEPD + DPEND + C_CONFIANZA) * SueldoDiario. Example: 15
    ''' table days, 15 counted days and a daily wage of 365 give 15/365*15*365 = 225.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim DM As Integer               'dias del mes (28,29,30,31)
            Dim C_CONFIANZA As Integer      'concepto prestaciones
            Dim TOTAL_DIAS_AGUINALDO As Integer     'dias af para integrar AGUI
            Dim AÑO As Integer                      'dias aguinaldo para antiguedad (AÑO) del Empleado
            Dim DIAS_AGUI As Double                 'total de dias de aguinaldo
            Dim CalSue As Integer


            CalSue = IIf(Mid(gPERIODO.Categoria, 1, 1) = "S", 1, 0)
            DM = DateTime.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))
            C_CONFIANZA = 0
            If DM = 31 And Mid(gPERIODO.Categoria, 1, 1) = "Q" And gPERIODO.IsMesFin = True And Mid(gTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                C_CONFIANZA = 1
            End If

            'Módulo No 2 TABLA DIAS AGUINALDO/VACACIONES
            '2.1 antiguedad
            AÑO = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            '2.2 dias aguinaldo para la antiguedad del usuario
            Dim RegDTE() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim(), "'", "''") & "' AND antiguedad = '" & AÑO & "'")

            'SE AGREGA EVALUACION PARA UNA SOLA LINEA(ANTIGUEDAD PUEDE COINCIDIR EN UN MISMO FACTOR)
            If RegDTE.Length > 0 Then
                ' The table row is chosen by worker type and seniority, with seniority compared as
                ' a quoted string. With no matching row, DIAS_AGUI stays 0 and AGUI is set to 0.
                TOTAL_DIAS_AGUINALDO = RegDTE(0)!dias_aguinaldo

                ' In VB the / operator always divides in floating point, so the Integer day count
                ' is not truncated before it multiplies.
                DIAS_AGUI = (TOTAL_DIAS_AGUINALDO / 365) * (gCONCEPTOS.Item("DNOM").Total + gCONCEPTOS.Item("SEPD").Total + gCONCEPTOS.Item("DPEND").Total + C_CONFIANZA) * mTRABAJADOR.SueldoDiario
            End If

            gCONCEPTOS.Item("AGUI").Total = DIAS_AGUI
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PVAC follows the same formula as AGUI, but with the dias_vacaciones column: days/365 *
    ''' counted days (plus the C_CONFIANZA day) * SueldoDiario.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO

            Dim DM As Integer               'dias del mes (28,29,30,31)
            Dim C_CONFIANZA As Integer      'concepto prestaciones
            Dim TOTAL_DIAS_VACACIONES As Integer    'dias vacaciones para integrar vaca
            Dim DIAS_VACA As Double                 'total de dias de vacaciones

            Dim CalSue As Integer
            Dim AÑO As Integer                      'dias vacaciones para antiguedad (AÑO) del Empleado

            CalSue = IIf(Mid(gPERIODO.Categoria, 1, 1) = "S", 1, 0)

            DM = DateTime.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))
            C_CONFIANZA = 0

            If DM = 31 And Mid(gPERIODO.Categoria, 1, 1) = "Q" And gPERIODO.IsMesFin = True And Mid(gTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                C_CONFIANZA = 1
            End If

            '2.1 antiguedad
            AÑO = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            '2.2 dias vacaciones para la antiguedad del usuario
            Dim RegDTE() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim(), "'", "''") & "' AND antiguedad = '" & AÑO & "'")

            If RegDTE.Length > 0 Then
                ' With no row for this type and seniority, DIAS_VACA stays 0 and PVAC is set to 0.
                TOTAL_DIAS_VACACIONES = RegDTE(0)!dias_vacaciones

                DIAS_VACA = (TOTAL_DIAS_VACACIONES / 365) * (gCONCEPTOS.Item("DNOM").Total + gCONCEPTOS.Item("SEPD").Total + gCONCEPTOS.Item("DPEND").Total + C_CONFIANZA) * mTRABAJADOR.SueldoDiario
            End If

            gCONCEPTOS.Item("PVAC").Total = DIAS_VACA
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR is SueldoIntegrado * (Dias + C_CONFIANZA - DAUS) * 0.02, with no CalSue day. Example:
    ''' 400 * (15 + 1 - 2) * 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tot_PR_SAR As Double
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gPERIODO As CLS_PERIODO = mPERIODO

            Dim DM As Integer
            Dim C_CONFIANZA As Integer
            Dim DF_FAL As Integer

            DM = DateTime.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))

            C_CONFIANZA = 0

            If DM = 31 And Mid(gPERIODO.Categoria, 1, 1) = "Q" And gPERIODO.IsMesFin = True And Mid(gTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                C_CONFIANZA = 1
            End If

            ' Days absent from DAUS lower the SAR base one for one.
            DF_FAL = gCONCEPTOS.Item("DAUS").Total

            Tot_PR_SAR = mTRABAJADOR.SueldoIntegrado * ((gPERIODO.Dias + C_CONFIANZA) - DF_FAL) * 0.02
            gCONCEPTOS.Item("SAR").Total = Tot_PR_SAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROPV is the vacation provision times the premium percent from the same table row, without
    ''' the C_CONFIANZA day. Example: 12 vacation days, 15 counted days, daily wage 365 and
    ''' porcentaje_prima 25 give 12/365*15*365*0.25 = 45.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim ANT As Integer              'antiguedad del empleado
            Dim DIAS_VACACIONES As Integer  'dias vacaciones para la antiguedad del empleado
            Dim PORC_PRI_VACA As Double     'porcentaje de prima vacacional para la antiguedad del empleado 
            Dim TOT_PR_VACA As Double       'total de prima vacacional
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim CalSue As Integer

            CalSue = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            ' Seniority uses the same year-boundary count plus one as the bonus and vacation
            ' routines, so all three read the same table row.
            ANT = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim RegDTE() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim(), "'", "''") & "' AND antiguedad = '" & ANT & "'")

            If RegDTE.Length > 0 Then
                DIAS_VACACIONES = RegDTE(0)!dias_vacaciones
                PORC_PRI_VACA = RegDTE(0)!porcentaje_prima
                TOT_PR_VACA = (DIAS_VACACIONES / 365) * (gCONCEPTOS.Item("DNOM").Total + gCONCEPTOS.Item("SEPD").Total + gCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PORC_PRI_VACA / 100)
            End If
            gCONCEPTOS.Item("PROPV").Total = TOT_PR_VACA
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "600-FUNCIONES TOTALES ESPECIALES-SN"

    ''' <summary>
    ''' Resets 2%SN, B2%N and BIETU, then fills them in one pass over every concept. 2%SN gets each
    ''' qualifying total times _2PorcientoSobreNomina, and B2%N gets the plain base.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lsCALC As String

            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0

            mCONCEPTOS.Item("BIETU").Total = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                ' The trailing comma, together with the leading comma added below, forms ",key,".
                ' Spaces are removed from the list, but the key is only trimmed at its ends.
                lsCALC = mCONCEPTO.Clave.Trim & ","
                ' The list is wrapped in commas and the key searched as ",key,", so only a
                ' whole key in Conceptos2pSn matches, first and last included.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & lsCALC) > 0 And mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' The parameter is used as a factor, not divided by 100. Example: a factor of
                    ' 0.02 on a total of 1000 adds 20.
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total
                End If


                ' The IETU base takes whole keys of ConceptosIETU only. It applies no type,
                ' Totaliza or zero filter.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS.Item("BIETU").Total += mCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "700-MATRICES Y SUMATORIAS"

    ''' <summary>
    ''' Resets PERC and NOGR first, so calling this again does not add twice. PERC sums type "P"
    ''' concepts that have Totaliza set. NOGR sums type "P" concepts of class AJUSTE whatever their
    ''' Totaliza, so one concept can count in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total

                End If

                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.ClaseCon.Trim() = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets DEDU and sums every type "D" concept that has Totaliza set. The reset makes a second
    ''' call give the same result.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim() = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "800-NOMINA ELECTRÓNICA-CHEQUE-EFECTIVO-TARJETA-SOBREGIROS"

    ''' <summary>
    ''' The net is PERC minus DEDU, so both must be filled first. SGIRO is recomputed only when DEDU
    ''' is nonzero, and otherwise it keeps its earlier value. Example: PERC 1000 and DEDU 1200 give
    ''' a net of -200 and SGIRO 200.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SOB_GIRO As Integer
            Dim Q_TOT As Double
            Dim TOT_SGR As Double
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Q_TOT = gCONCEPTOS.Item("PERC").Total - gCONCEPTOS.Item("DEDU").Total
            If gCONCEPTOS.Item("DEDU").Total <> 0 Then
                SOB_GIRO = CLS_CONCEPTO.CreaSobreGiro(gTRABAJADOR.Clave.Trim(), gPERIODO.SecuenciaActual, Q_TOT, gPERIODO.Clave.Trim())
                If Q_TOT < 0 Then
                    TOT_SGR = Q_TOT * -1
                    gCONCEPTOS.Item("SGIRO").Total = TOT_SGR
                Else
                    gCONCEPTOS.Item("SGIRO").Total = 0
                End If
            End If
            'carga sobregiro capturado
            If gCONCEPTOS.Item("SGIRO").Capturado Then
                gCONCEPTOS.Item("SGIRO").Total = gCONCEPTOS.Item("SGIRO").Cap1
            End If
            ' All three payment concepts are zeroed first, so at most one carries the net
            ' afterwards. The net can be negative.
            gCONCEPTOS.Item("CHEQ").Total = 0
            gCONCEPTOS.Item("TOTA").Total = 0
            gCONCEPTOS.Item("TARJ").Total = 0

            ' The payment type is matched case-insensitively after trimming. Any other value
            ' leaves TARJ, CHEQ and TOTA all at 0.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                gCONCEPTOS.Item("TARJ").Total = Q_TOT
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                gCONCEPTOS.Item("CHEQ").Total = Q_TOT
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                gCONCEPTOS.Item("TOTA").Total = Q_TOT
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes all three payment concepts, so no net amount is assigned to card, check or cash.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("CHEQ").Total = 0
            mCONCEPTOS.Item("TOTA").Total = 0
            mCONCEPTOS.Item("TARJ").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Adds the taxable part, Total minus Exento, of one concept to PGR1, PGR2 or PGR3 for
    ''' Reglamento codes 80, 86 and 79; other codes add nothing. It does not reset these totals, so
    ''' repeated calls accumulate. Example: code 80 with Total 500 and Exento 200 adds 300 to PGR1.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '*****acumulado para el reglamente de ISR
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub

End Class
