' Computes per-worker payroll provisions and totals: social-security and housing-fund
' contributions, year-end bonus, vacation and vacation premium, retirement savings, and a fixed
' sports allowance. It also works out the perception, deduction and net-pay concepts. Every
' routine takes the worker, the period and the concept collection, and writes its result into a
' named concept's Total instead of returning a value. Later routines read Totals written by
' earlier ones, so the order matters: PERC and DEDU must be computed before the net-pay routines
' that subtract them. Each routine catches its own exceptions and shows them in a message box, so
' a failed step leaves its target concept holding whatever value it had before.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.Comunes.COMUNES
Imports LORVAVEX.Comunes.Nomina
Imports System.Data
Imports System.Windows.Forms


Partial Public Class CLS_CRYSTAL_SYMERIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the employer social-security provision from the newest rate row on or before the
    ''' period start, the worker's integrated salary and the absence day counts. It stores three
    ''' results: the disability part (PROIV), the old-age part (PROCV), and their sum with the other
    ''' parts (PIMSP).
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dcCFP As Double, dcCPP As Double, dcPDP As Double, dcCRPP As Double, Timss As Double
            Dim dcAPINF As Double, dcIVP As Double, dcGuard As Double, dcIVST As Double, dcRetiro As Double
            Dim IMSS_CR As Double, ISN As Double, DUC As Double
            Dim dcCVP As Double
            Dim dts() As DataRow
            Dim dt As DataRow
            'VARIABLES DE APOYO
            Dim SALARIO_MINIMO As Double
            Dim SALARIO_MINIMO_25 As Double
            Dim SALARIO_MINIMO_3 As Double
            Dim DIAS_ADI As Integer, DIAS_INC As Integer, DIAS_INCA_PREV As Integer
            Dim DIAS_MES As Integer
            Dim ASEG_DEL_CTE As Double

            Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mperiodo1 As CLS_PERIODO = mPERIODO

            ' Minimum-wage multiples used as thresholds below: 3 times for the excess-quota part
            ' and 25 times for the salary ceiling in the disability and old-age parts.
            SALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            SALARIO_MINIMO_25 = SALARIO_MINIMO * 25
            SALARIO_MINIMO_3 = SALARIO_MINIMO * 3

            'OBTENIENDO LOS DIAS DEL MES EN LA FECHA INICIAL DEL PERIODO

            DIAS_MES = (DateTime.DaysInMonth(mperiodo1.FechaInicial.Year, mperiodo1.FechaInicial.Month))
            ' The other provisions can add a day for 31-day months, but here this stays 0, so it
            ' adds nothing to any formula in this routine.
            DIAS_ADI = 0

            ' Rows are sorted newest first, so dts(0) is the rate set in force at the period's
            ' start date. With no row, every rate stays 0 and all parts
            ' come out 0.
            dts = dbPORCIMSS.Select("FECHA<=#" & mperiodo1.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' Only retiro, cvp and APINF fall back to 0 when their column is null. A null in any
            ' other rate column raises an exception, which the Catch turns into a message, and no
            ' Total is written.
            If dts.Length > 0 Then dt = dts(0) : dcCFP = dt!cfp : dcCPP = dt!cpp : dcPDP = dt!pdp : dcCRPP = dt!crpp : dcIVP = dt!ivp : dcGuard = dt!guard : dcIVST = dt!ivst : dcRetiro = IIf(Not IsDBNull(dt!retiro), dt!retiro, 0) : dcCVP = IIf(Not IsDBNull(dt!cvp), dt!cvp, 0) : dcAPINF = IIf(Not IsDBNull(dt!APINF), dt!APINF, 0)

            ' Absences minus incapacity days, so DIAS_INCA_PREV + DIAS_INC equals the DAUS total.
            ' The fixed-fee, excess, cash-benefit and pensioner parts subtract only incapacity
            ' days, while the risk, disability, daycare and old-age parts subtract all absence
            ' days.
            DIAS_INC = CDbl(mconcepto!DAUS.Total - mconcepto!DINCAP.Total)
            DIAS_INCA_PREV = mconcepto!DINCAP.Total

            'riesgos del trabajo
            dts = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dts.Length > 0 Then
                dt = dts(0)
                ASEG_DEL_CTE = dt!RIESGO_TRABAJO
            Else
                ASEG_DEL_CTE = 0
            End If

            'ACV' TRABAJADOR Y PATRON
            'CFP*DNOM*SM
            'BENEFICIARIOS DE ASEGURADOS PERMANENTES
            dcCFP = SALARIO_MINIMO * (mperiodo1.Dias + DIAS_ADI - DIAS_INCA_PREV) * (dcCFP / 100)  'PERIODO

            'cpp
            If mtrabajador1.SueldoIntegrado > SALARIO_MINIMO_3 Then
                dcCPP = ((mtrabajador1.SueldoIntegrado - SALARIO_MINIMO_3) * (mperiodo1.Dias + DIAS_ADI - DIAS_INCA_PREV)) * (dcCPP / 100)
            Else
                dcCPP = 0
            End If

            'pdp
            dcPDP = (mtrabajador1.SueldoIntegrado * (mperiodo1.Dias + DIAS_ADI - DIAS_INCA_PREV) * (dcPDP / 100))

            'crpp
            dcCRPP = ((mtrabajador1.SueldoIntegrado * (mperiodo1.Dias + DIAS_ADI - DIAS_INCA_PREV)) * (dcCRPP / 100))

            'TRABAJADOR Y PATRON
            'riesgos del trabajo
            Timss = ((mtrabajador1.SueldoIntegrado * (mperiodo1.Dias + DIAS_ADI - (DIAS_INCA_PREV + DIAS_INC))) * (ASEG_DEL_CTE / 100))

            'invpen
            If mtrabajador1.SueldoIntegrado >= SALARIO_MINIMO_25 Then
                IMSS_CR = SALARIO_MINIMO * dcIVST * ((mperiodo1.Dias - (DIAS_INCA_PREV + DIAS_INC))) * (dcIVP / 100)
            Else
                IMSS_CR = ((mtrabajador1.SueldoIntegrado * (mperiodo1.Dias + DIAS_ADI - (DIAS_INCA_PREV + DIAS_INC))) * (dcIVP / 100))
            End If
            'guard
            ISN = ((mtrabajador1.SueldoIntegrado * (mperiodo1.Dias + DIAS_ADI - (DIAS_INCA_PREV + DIAS_INC))) * (dcGuard / 100))

            ' Applies the same 25-minimum-wage ceiling as the disability part. The old-age amount
            ' DUC then uses either the capped base or the integrated salary.
            If mtrabajador1.SueldoIntegrado >= SALARIO_MINIMO_25 Then

                'cvp
                DUC = (SALARIO_MINIMO * dcIVST * ((mperiodo1.Dias + DIAS_ADI - (DIAS_INCA_PREV + DIAS_INC))) * (dcCVP / 100))

                'APINF
                dcAPINF = (SALARIO_MINIMO * dcIVST * (mconcepto!DNOM.Total + mconcepto!DPEND.Total + DIAS_ADI) * (dcAPINF / 100))

            Else

                'cvp
                DUC = ((mtrabajador1.SueldoIntegrado * (mperiodo1.Dias + DIAS_ADI - (DIAS_INCA_PREV + DIAS_INC))) * (dcCVP / 100))

                'APINF
                dcAPINF = (mtrabajador1.SueldoIntegrado * (mconcepto!DNOM.Total + mconcepto!DPEND.Total + DIAS_ADI)) * (dcAPINF / 100)

            End If

            ' The disability and old-age parts are also stored on their own, and the sum goes into
            ' PIMSP. These writes come last, so an exception earlier in the routine leaves all
            ' three Totals unchanged.
            mconcepto!PROIV.Total = IMSS_CR
            mconcepto!PROCV.Total = DUC
            ' Sum of the eight parts. For example, parts of 260, 65, 100, 50, 120, 30, 40 and 80
            ' give 745.
            mconcepto!PIMSP.Total = dcCFP + dcCPP + dcPDP + dcCRPP + Timss + IMSS_CR + ISN + DUC

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing-fund provision: 5 percent of the integrated salary times the period days plus any
    ''' extra day, minus all absence days.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dcPINFP As Double
        Try
            Dim DIAS_MES As Integer
            Dim DIAS_INCA_PREV As Integer
            Dim DIAS_ADI As Integer

            Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mperiodo1 As CLS_PERIODO = mPERIODO

            DIAS_MES = (DateTime.DaysInMonth(mperiodo1.FechaInicial.Year, mperiodo1.FechaInicial.Month))

            DIAS_ADI = 0
            ' Adds one day only when all of these hold: the start month has 31 days, the period
            ' category starts with "Q", the period is flagged as month end, the worker type starts
            ' with "C", and the PagoConfianza parameter is set. A 15-day period then counts 16
            ' days.
            If DIAS_MES = 31 And Mid(mperiodo1.Categoria, 1, 1) = "Q" And mperiodo1.IsMesFin = True And Mid(mtrabajador1.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DIAS_ADI = 1
            End If

            DIAS_INCA_PREV = CDbl(mconcepto!DAUS.Total)
            ' For example, an integrated salary of 400 over 15 days plus the extra day, with no
            ' absences, gives 400 * 16 * 0.05 = 320.
            dcPINFP = (mtrabajador1.SueldoIntegrado * (mperiodo1.Dias + DIAS_ADI - DIAS_INCA_PREV)) * 0.05

            mCONCEPTOS!PINFP.Total = dcPINFP

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus provision, using the bonus days from the integration-table row for the
    ''' worker's type and seniority, prorated over 365 days.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ANTIGUEDAD As Integer
        Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim dias_aguinaldo As Integer
        Dim dcPROAG As Double
        Dim dts() As DataRow
        Try
            ' Seniority is the completed anniversaries at the period's final date, plus one. A
            ' hire in late December with a period ending in early January of the next year
            ' gives 1. The same seniority rule is repeated
            ' in the aguinaldo and vacation provisions below.
            ANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Matches on the trimmed worker type and the seniority. When no row matches, the
            ' provision stays 0 and 0 is still written to PROAG.
            dts = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If dts.Length > 0 Then
                dias_aguinaldo = dts(0)!dias_aguinaldo
                ' For example, 15 bonus days, 15 paid days (DNOM + DPEND) and a daily salary of
                ' 300 give 15 / 365 * 15 * 300 = 184.93. Unlike AGUI, this routine adds no extra
                ' day.
                dcPROAG = (dias_aguinaldo / 365) * (mconcepto!DNOM.Total + mconcepto!DPEND.Total) * mTRABAJADOR.SueldoDiario
            End If
            mconcepto!PROAG.Total = dcPROAG
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same bonus proration as PROAG, except that the extra month-end day is added to the paid
    ''' days. The result is written to AGUI.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIAS_MES As Integer
        Dim DIAS_ADI As Integer
        Dim ANTIGUEDAD As Integer
        Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mperiodo1 As CLS_PERIODO = mPERIODO
        Dim dias_aguinaldo As Integer
        Dim dcAGUI As Double
        Dim dts() As DataRow
        Try
            DIAS_MES = (DateTime.DaysInMonth(mperiodo1.FechaInicial.Year, mperiodo1.FechaInicial.Month))
            DIAS_ADI = 0
            If DIAS_MES = 31 And Mid(mperiodo1.Categoria, 1, 1) = "Q" And mperiodo1.IsMesFin = True And Mid(mtrabajador1.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DIAS_ADI = 1
            End If
            ANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dts = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If dts.Length > 0 Then
                ' The row value is stored in an Integer, so a fractional day count from the table
                ' is rounded before the proration.
                dias_aguinaldo = dts(0)!dias_aguinaldo
                dcAGUI = (dias_aguinaldo / 365) * (mconcepto!DNOM.Total + mconcepto!DPEND.Total + DIAS_ADI) * mTRABAJADOR.SueldoDiario
            End If
            mconcepto!AGUI.Total = dcAGUI
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: the integration-table vacation days prorated over 365, times paid days
    ''' plus any extra month-end day, times the daily salary. It writes 0 when no row matches.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ANTIGUEDAD As Integer
        Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim DIAS_MES As Integer
        Dim DIAS_ADI As Integer
        Dim dias_vacaciones As Integer
        Dim dcPVAC As Double
        Dim dts() As DataRow
        Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mperiodo1 As CLS_PERIODO = mPERIODO
        Try
            DIAS_MES = (DateTime.DaysInMonth(mperiodo1.FechaInicial.Year, mperiodo1.FechaInicial.Month))
            DIAS_ADI = 0
            If DIAS_MES = 31 And Mid(mperiodo1.Categoria, 1, 1) = "Q" And mperiodo1.IsMesFin = True And Mid(mtrabajador1.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DIAS_ADI = 1
            End If
            ANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dts = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If dts.Length > 0 Then
                dias_vacaciones = dts(0)!dias_vacaciones
                dcPVAC = (dias_vacaciones / 365) * (mconcepto!DNOM.Total + mconcepto!DPEND.Total + DIAS_ADI) * mTRABAJADOR.SueldoDiario
            End If
            mconcepto!PVAC.Total = dcPVAC
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation-premium provision: the prorated vacation days times paid days times the daily
    ''' salary, scaled by the row's premium percentage. No extra month-end day is added.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ANTIGUEDAD As Integer
        Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim dias_vacaciones As Integer, PORCENTAJE_PRIMA As Double
        Dim dcPROPV As Double
        Dim dts() As DataRow
        Try
            ANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dts = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If dts.Length > 0 Then
                dias_vacaciones = dts(0)!dias_vacaciones
                PORCENTAJE_PRIMA = dts(0)!porcentaje_prima
                ' For example, 12 vacation days, 15 paid days, a daily salary of 300 and a 25
                ' percent premium give 12 / 365 * 15 * 300 * 0.25 = 36.99.
                dcPROPV = (dias_vacaciones / 365) * (mconcepto!DNOM.Total + mconcepto!DPEND.Total) * mTRABAJADOR.SueldoDiario * (PORCENTAJE_PRIMA / 100)
            End If
            mconcepto!PROPV.Total = dcPROPV
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement-savings provision: 2 percent of the integrated salary over the period days plus
    ''' any extra day, minus all absences (DAUS). For example, 400 * 15 * 0.02 = 120.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim dcSAR As Double
        Dim DIAS_MES As Integer, DIAS_ADI As Integer, DIAS_INC As Integer
        Try
            Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mperiodo1 As CLS_PERIODO = mPERIODO
            DIAS_MES = (DateTime.DaysInMonth(mperiodo1.FechaInicial.Year, mperiodo1.FechaInicial.Month))
            DIAS_ADI = 0
            If DIAS_MES = 31 And Mid(mperiodo1.Categoria, 1, 1) = "Q" And mperiodo1.IsMesFin = True And Mid(mtrabajador1.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DIAS_ADI = 1
            End If
            DIAS_INC = CDbl(mconcepto!DAUS.Total)
            dcSAR = (mtrabajador1.SueldoIntegrado * (mperiodo1.Dias + DIAS_ADI - DIAS_INC)) * (0.02)

            mconcepto!SAR.Total = dcSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to 210 only for an active worker of type "SAB" in company "003" and branch "043".
    ''' For anyone else AYDE is not reset and keeps whatever it held.
    ''' </summary>
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
            If mtrabajador1.Activo = True Then
                If mtrabajador1.TipoTrabajador.Trim = "SAB" Then
                    If mtrabajador1.ClaveCompania.Trim = "003" And mtrabajador1.ClaveSucursal.Trim = "043" Then
                        mconcepto!AYDE.Total = 210
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the perception totals from the current collection. PERC sums perceptions flagged
    ''' Totaliza, and NOGR sums perceptions of class AJUSTE. A concept that meets both tests is
    ''' counted in both totals.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTO As CLS_CONCEPTO
        Try

            ' Both totals are cleared first so that running the routine again does not add onto
            ' the previous sum. An exception partway through the loop leaves a partial sum.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each c_CONCEPTO In mCONCEPTOS
                If c_CONCEPTO.TipoConcepto.Trim = "P" And c_CONCEPTO.Totaliza = True Then mCONCEPTOS("PERC").Total += c_CONCEPTO.Total
                If c_CONCEPTO.TipoConcepto.Trim = "P" And c_CONCEPTO.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += c_CONCEPTO.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU as the sum of deduction concepts flagged Totaliza, after clearing it. It must
    ''' run after every deduction is computed and before any net-pay routine.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_CONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each c_CONCEPTO In mCONCEPTOS
                If c_CONCEPTO.TipoConcepto.Trim = "D" And c_CONCEPTO.Totaliza = True Then mCONCEPTOS("DEDU").Total += c_CONCEPTO.Total
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits net pay (PERC minus DEDU) into a single payment-method concept chosen by the worker's
    ''' payment type.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim NETO As Double
        Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            NETO = mconcepto("PERC").Total - mconcepto("DEDU").Total

            'CALCULO DE NOMINA ELECTRONICA
            mconcepto("CHEQ").Total = 0
            ' All three payment concepts are cleared first. A payment type other than card, cheque
            ' or cash therefore leaves all three at 0, and a change of method does not leave a
            ' stale amount in the old one.
            mconcepto("TOTA").Total = 0
            mconcepto("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mconcepto("TARJ").Total = NETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mconcepto("CHEQ").Total = NETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mconcepto("TOTA").Total = NETO
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same payment split as the previous routine, plus an overdraft step that runs only when
    ''' deductions are nonzero.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim NETO As Double
        Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            NETO = mconcepto("PERC").Total - mconcepto("DEDU").Total

            'CREACION DEL SOBRE GIRO POR EL MISMO IMPORTE DE LAS DEDUCCIONES
            If mconcepto("DEDU").Total <> 0 Then
                ' Passes the worker key, the period's current sequence, the net and the period key
                ' to CreaSobreGiro. Its return value is not used here.
                Dim DUMMY As Integer = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, NETO, mPERIODO.Clave.Trim)

                'CALCULO DEL SOBRE GIRO
                If NETO < 0 Then
                    ' A negative net is recorded as a positive overdraft. For example, PERC 1000
                    ' and DEDU 1200 give NETO -200 and SGIRO 200, and the payment concept still
                    ' receives -200. When DEDU is 0, SGIRO is left untouched.
                    Dim SGIRO As Double = NETO * -1
                    mconcepto("SGIRO").Total = SGIRO
                Else
                    mconcepto("SGIRO").Total = 0
                End If
            End If

            'CALCULO DE NOMINA ELECTRONICA
            mconcepto("CHEQ").Total = 0
            mconcepto("TOTA").Total = 0
            mconcepto("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mconcepto("TARJ").Total = NETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mconcepto("CHEQ").Total = NETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mconcepto("TOTA").Total = NETO
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque payment only, CHEQ1 is perceptions minus concepts 51, 59, 65 and REDO,
    ''' not minus all deductions. For example, PERC 1000 less 100, 50, 0 and 0.5 gives 849.5. For
    ''' other payment types CHEQ1 is not reset.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mconcepto("CHEQ1").Total = mconcepto("PERC").Total - (mconcepto("51").Total + mconcepto("59").Total + mconcepto("65").Total + mconcepto("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash payment only, TOTA is set to PERC minus DEDU. CHEQ and TARJ are left untouched, and
    ''' for other payment types nothing is written.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim NETO As Double
        Try
            'MODIFICACION 29/07/2013
            'FORMULA ALTERNATIVA CUANDO SOLO SE LE DAN PERCEPCIONES AL TRABAJADOR EN EFECTIVO
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                NETO = mconcepto("PERC").Total - mconcepto("DEDU").Total
                mconcepto("TOTA").Total = NETO
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

End Class
