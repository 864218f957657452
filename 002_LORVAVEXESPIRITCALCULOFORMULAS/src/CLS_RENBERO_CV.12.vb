' Payroll formulas for one worker and one period. Each public method reads the worker, the period,
' lookup tables and totals already written by other methods, then writes its result into the Total
' (and sometimes Cap1) of keyed entries in the shared concept collection instead of returning a
' value. Because methods read each other's totals, call order matters: day counts such as DAUS,
' DINCAP, DNOM, DPEND and DVIG must be filled before the provisions that consume them, and the
' PERC and DEDU sums must come after the concepts they total. The seniority-based provisions look
' up days and percentages in dbTIPOSINTEGRACION by worker type and seniority. Exceptions are shown
' in a message box and swallowed, leaving whatever had been written before the failure.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.FORMULA

Partial Public Class CLS_RENBERO_CV
	Implements I_FORMULARIO

#Region "CONCEPTOS DE PAGOS A TRABAJADORES "

    ''' <summary>
    ''' Fills SEPD from the day totals: Cap1 gets a sixth of DNOM and Total a sixth of DVIG. For
    ''' example, DNOM 6 and DVIG 3 give Cap1 1 and Total 0.5. This method also writes DAUS, so
    ''' whichever of it and c_DAUS_DiasAusentismos runs later decides DAUS.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CodigoError As Integer = 0
        Dim sTrabajador As CLS_TRABAJADORc
        Dim sPeriodo As CLS_PERIODO
        Dim sConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Vigencia As Object

        Try
            sTrabajador = mTRABAJADOR
            sPeriodo = mPERIODO
            sConceptos = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                Vigencia = sConceptos("DNOM").Total / 6
            Else
                Vigencia = sConceptos("DVIG").Total / 6
            End If

            ' Cap1 is overwritten unconditionally here, so any value captured for SEPD beforehand
            ' is replaced.
            sConceptos("SEPD").Cap1 = sConceptos("DNOM").Total / 6
            sConceptos("SEPD").Total = sConceptos("DVIG").Total / 6

            ' For a period of exactly 7 days the values just computed are discarded and SEPD ends
            ' at zero in both fields.
            If sPeriodo.Dias = 7 Then
                sConceptos("SEPD").Cap1 = 0
                sConceptos("SEPD").Total = 0

            End If

            ' With PagoVigencia "NO", DAUS becomes the sum of the eight absence-type day concepts
            ' listed here, so those must already hold their totals. Otherwise DAUS is fixed at 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                sConceptos("DAUS").Total = sConceptos("DIASF").Total + sConceptos("DINCAP").Total + sConceptos("DIASM").Total + sConceptos("DIAST").Total + sConceptos("DIASO").Total + sConceptos("DIASP").Total + sConceptos("DIASR").Total + sConceptos("DIASS").Total
            Else
                sConceptos("DAUS").Total = 7

            End If

        Catch ex As Exception
            ' Errors are reported with the worker key and not rethrown, so the caller continues
            ' with whatever SEPD and DAUS values were already set.
            MessageBox.Show("c_SEPD_SeptimoDia (" & sTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the DAUS total. A captured Cap1 wins over the worker's DiasAusentismo, and the
    ''' Capturado flag lets an explicit capture of 0 win too. Cap1 0 with Capturado True gives 0;
    ''' Cap1 0 with Capturado False falls back to the worker's count.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CodigoError As Integer = 0
        Dim sTrabajador As CLS_TRABAJADORc
        Dim sConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            sTrabajador = mTRABAJADOR
            sConceptos = mCONCEPTOS

            'AQUI SE DEBE VALIDAR LA INFORMACION FISICA
            'SI HUBIERA INFORMACION FISICA LO TOMAMOS SINO PASAMOS A LO ORIGINAL

            If sConceptos("DAUS").Cap1 <> 0 Or sConceptos("DAUS").Capturado Then 'REALIZO EL IF PARA QUE TOME EN CUENTA SI ESTA CAPTURADO FISICO MI ZERO
                sConceptos("DAUS").Total = sConceptos("DAUS").Cap1
            Else
                sConceptos("DAUS").Total = sTrabajador.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period, inclusive at both
    ''' ends, and stores that count in DPE, so each matching row counts as one day.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CodigoError As Integer = 0
        Dim sTrabajador As CLS_TRABAJADORc
        Dim sConceptos As CLS_COLLECTION_CONCEPTOS
        Dim sPeriodo As CLS_PERIODO

        Dim dtAusentismos As DataTable
        Dim drAusentismos() As DataRow
        Dim Criterio As String
        Dim DiasPE As Integer

        Try
            sTrabajador = mTRABAJADOR
            sConceptos = mCONCEPTOS
            sPeriodo = mPERIODO

            dtAusentismos = sTrabajador.GetAusentismos

            ' With no absence table, DiasPE keeps its Integer default of 0, so DPE is written as
            ' 0.
            If dtAusentismos Is Nothing Then
            Else
                ' DataTable.Select expressions need dates wrapped in # and written month-first,
                ' hence the fixed MM/dd/yyyy format regardless of the machine culture.
                Criterio = "(fecha_ausentismo>=#" & Format(sPeriodo.FechaInicial, "MM/dd/yyyy") & "#" & ") " & _
                        "AND (fecha_ausentismo<=#" & Format(sPeriodo.FechaFinal, "MM/dd/yyyy") & "#" & ") " & _
                        "AND (tipo_ausentismo IN ('PE'))"
                drAusentismos = dtAusentismos.Select(Criterio)
                DiasPE = drAusentismos.Length

            End If

            sConceptos("DPE").Total = DiasPE
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso straight into DDESC. Unlike DAUS and DINCAP, there is no
    ''' captured-value override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CodigoError As Integer = 0
        Dim sConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            sConceptos = mCONCEPTOS


            sConceptos("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture rule as DAUS: Cap1 when non-zero or flagged Capturado, else the
    ''' worker's DiasIncapacidad. c_PIMSP_PROVISION_IMSS_ reads this total, so this must run first.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CodigoError As Integer = 0
        Dim sCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            sCONCEPTOS = mCONCEPTOS

            'AQUI SE DEBE VALIDAR LA INFORMACION FISICA
            'SI HUBIERA INFORMACION FISICA LO TOMAMOS SINO PASAMOS A LO ORIGINAL

            If sCONCEPTOS("DINCAP").Cap1 <> 0 Or sCONCEPTOS("DINCAP").Capturado Then 'REALIZO EL IF PARA QUE TOME EN CUENTA SI ESTA CAPTURADO FISICO MI ZERO
                sCONCEPTOS("DINCAP").Total = sCONCEPTOS("DINCAP").Cap1
            Else
                sCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "REGISTRO PATRONAL "

    ''' <summary>
    ''' Builds PIMSP as the sum of eight terms (DELOS_CV and DELOS_PATRON through DELOS_PATRON_7).
    ''' Each term is a daily base times a day count times a percentage from the newest dbPORCIMSS
    ''' row. Terms 5 and 7 are also stored on their own in PROIV and PROCV. It reads DAUS and
    ''' DINCAP, so those must be set beforehand.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CodigoError As Integer = 0
        Dim sPeriodo As CLS_PERIODO

        Dim sCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SM, SM10, SM5 As Double
        Dim TDAP As Integer
        Dim TDI As Integer

        Dim dr() As DataRow
        Dim dr1 As DataRow
        Dim matrizp() As DataRow
        Dim matriz1 As DataRow
        Dim cfp, cpp, pdp, crpp, ivp, guard, ivst, rbp As Double

        Dim DELOS_CV, DELOS_PATRON, DELOS_PATRON_2, DELOS_PATRON_3, DELOS_PATRON_4, DELOS_PATRON_5, DELOS_PATRON_6, DELOS_PATRON_7, DELOS_PATRON_8 As Double

        Dim sTrabajador As CLS_TRABAJADORc

        Dim DIAS_BASE As Double

        Dim RETIRO As Double
        Dim CV_DINAMICO As Double
        Dim CV_INFONAVIT As Double

        Dim DiasPermisoEspecial As Integer


        Try
            sPeriodo = mPERIODO
            sCONCEPTOS = mCONCEPTOS
            sTrabajador = mTRABAJADOR

            ' AplicaUma "SI" on the PIMSP concept selects UMA_Diario as the base, else
            ' SalarioMinimoDf. SM10 (25 times) and SM5 (3 times) are thresholds derived from it;
            ' for example, SM 100 gives 2500 and 300.
            SM = IIf(sCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SM10 = SM * 25
            SM5 = SM * 3

            Dim DiasMes As Integer = Date.DaysInMonth(Year(sPeriodo.FechaInicial), Month(sPeriodo.FechaInicial))
            ' DiasPermisoEspecial stays 0 throughout, so every day count below reduces to Dias
            ' minus incapacity days or minus all absence days.
            DiasPermisoEspecial = 0


            ' Picks the newest rate row whose FECHA is not after the current clock time, by
            ' sorting descending and taking row 0. Now() is concatenated as text in the current
            ' culture. With no row, every rate stays 0 and so does every term.
            dr = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
            If dr.Length > 0 Then
                dr1 = dr(0)
                cfp = dr1("cfp") : cpp = dr1("cpp") : pdp = dr1("pdp") : crpp = dr1("crpp")
                ivp = dr1("ivp")
                guard = dr1("guard")
                ivst = dr1("ivst")
                ' Only retiro, cvp and APINF are guarded against DBNull and fall back to 0. The
                ' other rate columns are assigned directly and must hold values.
                RETIRO = IIf(Not IsDBNull(dr1("retiro")), dr1("retiro"), 0)
                CV_DINAMICO = IIf(Not IsDBNull(dr1("cvp")), dr1("cvp"), 0)
                CV_INFONAVIT = IIf(Not IsDBNull(dr1("APINF")), dr1("APINF"), 0)

            End If



            ' TDAP is absence days other than incapacity, so TDI + TDAP equals the DAUS total.
            ' Example: Dias 15, DAUS 3, DINCAP 1 gives TDI 1 and TDAP 2. DELOS_CV and terms 1 to 3
            ' then use 14 days, while terms 4 to 7 use 12. Assigning to Integer rounds fractional
            ' totals, with halves going to even.
            TDAP = sCONCEPTOS("DAUS").Total - sCONCEPTOS("DINCAP").Total
            TDI = sCONCEPTOS("DINCAP").Total

            ' The worker's RIESGO_TRABAJO percentage comes from the first matching row of
            ' gdtREgPATRONALES. With no row, rbp is 0 and term 4 is 0.
            matrizp = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")


            If matrizp.Length > 0 Then
                matriz1 = matrizp(0)
                rbp = matriz1("RIESGO_TRABAJO")
            Else
                rbp = 0
            End If


            ' This term uses the base SM rather than the worker's salary, so it does not change
            ' with SueldoIntegrado.
            DELOS_CV = SM * (sPeriodo.Dias + DiasPermisoEspecial - TDI) * (cfp / 100)
            ' Only the part of SueldoIntegrado above SM5 is charged. With SM 100 and
            ' SueldoIntegrado 450, that is 150 per day times the days times cpp percent.
            If mTRABAJADOR.SueldoIntegrado > SM5 Then
                DELOS_PATRON = ((mTRABAJADOR.SueldoIntegrado) - SM5) * (sPeriodo.Dias + DiasPermisoEspecial - TDI) * (cpp / 100)

            Else
                DELOS_PATRON = 0

            End If

            DELOS_PATRON_2 = mTRABAJADOR.SueldoIntegrado * (sPeriodo.Dias + DiasPermisoEspecial - TDI) * (pdp / 100)
            DELOS_PATRON_3 = mTRABAJADOR.SueldoIntegrado * (sPeriodo.Dias + DiasPermisoEspecial - TDI) * (crpp / 100)
            DELOS_PATRON_4 = mTRABAJADOR.SueldoIntegrado * (sPeriodo.Dias + DiasPermisoEspecial - (TDI + TDAP)) * (rbp / 100)

            ' At or above SM10 the daily base is capped at SM times ivst instead of the salary.
            ' The same cap applies to DELOS_PATRON_7 below.
            If (mTRABAJADOR.SueldoIntegrado >= SM10) Then
                DELOS_PATRON_5 = (SM * ivst) * (sPeriodo.Dias - (TDI + TDAP)) * (ivp / 100)
            Else
                DELOS_PATRON_5 = (mTRABAJADOR.SueldoIntegrado) * (sPeriodo.Dias + DiasPermisoEspecial - (TDI + TDAP)) * (ivp / 100)
            End If

            DELOS_PATRON_6 = mTRABAJADOR.SueldoIntegrado * (sPeriodo.Dias + DiasPermisoEspecial - (TDI + TDAP)) * (guard / 100)

            'RETIRO PORVISION
            If (mTRABAJADOR.SueldoIntegrado >= SM10) Then
                DELOS_PATRON_7 = (SM * ivst) * (sPeriodo.Dias + DiasPermisoEspecial - (TDI + TDAP)) * (CV_DINAMICO / 100)
                DELOS_PATRON_8 = (SM * ivst) * (sCONCEPTOS("DNOM").Total + sCONCEPTOS("DPEND").Total + DiasPermisoEspecial) * (CV_INFONAVIT / 100)
            Else
                DELOS_PATRON_7 = (mTRABAJADOR.SueldoIntegrado) * (sPeriodo.Dias + DiasPermisoEspecial - (TDI + TDAP)) * (CV_DINAMICO / 100)
                DELOS_PATRON_8 = (mTRABAJADOR.SueldoIntegrado) * (sCONCEPTOS("DNOM").Total + sCONCEPTOS("DPEND").Total + DiasPermisoEspecial) * (CV_INFONAVIT / 100)
            End If

            ' PROIV and PROCV hold terms 5 and 7 separately, while PIMSP also includes them in its
            ' sum.
            sCONCEPTOS("PROIV").Total = DELOS_PATRON_5
            sCONCEPTOS("PROCV").Total = DELOS_PATRON_7

            sCONCEPTOS("PIMSP").Total = DELOS_CV + DELOS_PATRON + DELOS_PATRON_2 + DELOS_PATRON_3 + DELOS_PATRON_4 + DELOS_PATRON_5 + DELOS_PATRON_6 + DELOS_PATRON_7

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PINFP is 5 percent of SueldoIntegrado for each counted day. Counted days are the period
    ''' days, plus the optional extra day, minus DAUS.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CodigoError As Integer = 0
        Dim sTrabajador As CLS_TRABAJADORc
        Dim sConceptos As CLS_COLLECTION_CONCEPTOS
        Dim sPeriodo As CLS_PERIODO
        Dim sDias, sDIFA As Integer

        Try
            sTrabajador = mTRABAJADOR
            sConceptos = mCONCEPTOS
            sPeriodo = mPERIODO

            Dim DiasMes As Integer = Date.DaysInMonth(Year(sPeriodo.FechaInicial), Month(sPeriodo.FechaInicial))
            Dim DiasPE As Integer = 0

            ' The extra day applies only when all five hold: FechaInicial's month has 31 days,
            ' Categoria starts with 'Q', IsMesFin is True, TipoTrabajador starts with 'C', and
            ' PagoConfianza is on. And does not short-circuit, so every operand is evaluated.
            ' AGUI, PVAC and SAR repeat the same test.
            If DiasMes = 31 And Mid(sPeriodo.Categoria, 1, 1) = "Q" And sPeriodo.IsMesFin = True And Mid(sTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DiasPE = 1 '+1 Conceptos de confianza * 31 dias = se pagan 16 dias * quincena
            End If

            sDIFA = sConceptos("DAUS").Total

            ' Example: SueldoIntegrado 500, Dias 15, DAUS 2, with the extra day, gives 14 days,
            ' and 500 × 14 × 0.05 = 350.
            sDias = sPeriodo.Dias + DiasPE - sDIFA

            sConceptos("PINFP").Total = sTrabajador.SueldoIntegrado * (sDias) * (5 / 100)
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the annual bonus pro rata: dias_aguinaldo / 365 of the daily salary for each DNOM
    ''' plus DPEND day. Unlike AGUI, it does not add the extra month-end day.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CodigoError As Integer = 0
        Dim sCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Dias As String
        Dim NUM, AGUINALDO As Double
        Dim DiasPeriodo As Integer
        Dim dr() As DataRow
        Dim dr1 As DataRow

        Try

            sCONCEPTOS = mCONCEPTOS

            ' Seniority is completed years of service plus one, so ant = 1 until the first
            ' anniversary of the hire date.
            Dim ant As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The seniority lookup matches the trimmed worker type and ant (compared as text), and
            ' only the first match is used. With no match AGUINALDO stays 0, so PROAG is
            ' overwritten with 0.
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")
            If dr.Length > 0 Then
                dr1 = dr(0)
                DiasPeriodo = dr1("dias_aguinaldo")
                ' / is floating division, so 15 / 365 is about 0.0411, not 0. With DNOM 14, DPEND
                ' 1 and SueldoDiario 200, the result is 15/365 × 15 × 200 ≈ 123.29.
                NUM = DiasPeriodo / 365
                AGUINALDO = NUM * (sCONCEPTOS("DNOM").Total + sCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            sCONCEPTOS("PROAG").Total = AGUINALDO

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " CONCEPTOS CLASIFICACIONES  "

    ''' <summary>
    ''' Same calculation as c_PROAG_PROVISION_AGUINALDO_, but it adds the extra month-end day to the
    ''' paid days and writes AGUI. With the extra day, the previous example uses 16 days: 15/365 ×
    ''' 16 × 200 ≈ 131.51.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CodigoError As Integer = 0
        Dim sConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Aguinaldo As Double
        Dim DiasPeriodo As Integer
        Dim Dias As String
        Dim Num As Double
        Dim sTrabajador As CLS_TRABAJADORc
        Dim sPeriodo As CLS_PERIODO
        Dim DiasPE As Integer
        Dim dr() As DataRow
        Dim dr1 As DataRow

        Try
            sConceptos = mCONCEPTOS
            sTrabajador = mTRABAJADOR
            sPeriodo = mPERIODO

            Dim DiasMes As Integer = Date.DaysInMonth(Year(sPeriodo.FechaInicial), Month(sPeriodo.FechaInicial))
            DiasPE = 0

            If DiasMes = 31 And Mid(sPeriodo.Categoria, 1, 1) = "Q" And sPeriodo.IsMesFin = True And Mid(sTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DiasPE = 1 '+1 Conceptos de confianza * 31 dias = se pagan 16 dias * quincena
            End If

            Dim ant As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")
            If dr.Length > 0 Then
                dr1 = dr(0)
                DiasPeriodo = dr1("dias_aguinaldo")
                Num = DiasPeriodo / 365

                Aguinaldo = Num * (sConceptos("DNOM").Total + sConceptos("DPEND").Total + DiasPE) * mTRABAJADOR.SueldoDiario
            End If

            sConceptos("AGUI").Total = Aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: dias_vacaciones / 365 × (DNOM + DPEND + extra day) × SueldoDiario. For
    ''' example, 12 vacation days, 15 paid days and 200 daily give about 98.63.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CodigoError As Integer = 0
        Dim sCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIASC As Integer
        Dim DIASV As Integer
        Dim NUMV, NUMP, IMPORTE_VAC As Double
        Dim dr() As DataRow
        Dim dr1 As DataRow
        Dim sTrabajador As CLS_TRABAJADORc
        Dim sPeriodo As CLS_PERIODO
        Dim DiasPE As Integer

        Try

            sCONCEPTOS = mCONCEPTOS
            sTrabajador = mTRABAJADOR
            sPeriodo = mPERIODO

            Dim DiasMes As Integer = Date.DaysInMonth(Year(sPeriodo.FechaInicial), Month(sPeriodo.FechaInicial))
            DiasPE = 0

            If DiasMes = 31 And Mid(sPeriodo.Categoria, 1, 1) = "Q" And sPeriodo.IsMesFin = True And Mid(sTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DiasPE = 1 '+1 Conceptos de confianza * 31 dias = se pagan 16 dias * quincena
            End If

            Dim ant As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")
            If dr.Length > 0 Then
                dr1 = dr(0)
                DIASV = dr1("dias_vacaciones")
                NUMV = DIASV / 365
                IMPORTE_VAC = NUMV * (sCONCEPTOS("DNOM").Total + sCONCEPTOS("DPEND").Total + DiasPE) * mTRABAJADOR.SueldoDiario
            End If
            ' Without a seniority row IMPORTE_VAC stays 0, so PVAC is overwritten with 0 rather
            ' than keeping an earlier value.
            sCONCEPTOS("PVAC").Total = IMPORTE_VAC
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium provision: the vacation accrual without the extra day, scaled by
    ''' porcentaje_prima. For example, 98.63 at 25 percent gives about 24.66, and a missing
    ''' seniority row writes 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CodigoError As Integer = 0
        Dim sCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIASC As Integer
        Dim DIASV As Integer
        Dim NUMV, NUMP, IMPORTE_VAC As Double
        Dim dr() As DataRow
        Dim dr1 As DataRow
        Dim sTrabajador As CLS_TRABAJADORc
        Dim sPeriodo As CLS_PERIODO

        Try

            sCONCEPTOS = mCONCEPTOS
            sTrabajador = mTRABAJADOR
            sPeriodo = mPERIODO

            Dim ant As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")
            If dr.Length > 0 Then
                dr1 = dr(0)
                DIASV = dr1("dias_vacaciones")
                Dim PORCENT_PRIMA As Double = dr1("porcentaje_prima")
                NUMV = DIASV / 365
                IMPORTE_VAC = NUMV * (sCONCEPTOS("DNOM").Total + sCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
                IMPORTE_VAC = IMPORTE_VAC * (PORCENT_PRIMA / 100)
            End If

            sCONCEPTOS("PROPV").Total = IMPORTE_VAC

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Stores 2 percent of SueldoIntegrado times (period days + extra day − DAUS). For example, 500
    ''' × (15 + 0 − 2) × 0.02 = 130.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CodigoError As Integer = 0
        Dim sCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SAR, Prov_sar As Double
        Dim Dias_inc As Integer
        Dim sTrabajador As CLS_TRABAJADORc
        Dim sPeriodo As CLS_PERIODO
        Dim DiasPE As Integer

        Try

            sCONCEPTOS = mCONCEPTOS
            sTrabajador = mTRABAJADOR
            sPeriodo = mPERIODO

            'AQUI SE DEBE VALIDAR LA INFORMACION FISICA
            'SI HUBIERA INFORMACION FISICA LO TOMAMOS SINO PASAMOS A LO ORIGINAL
            Dim DiasMes As Integer = Date.DaysInMonth(Year(sPeriodo.FechaInicial), Month(sPeriodo.FechaInicial))
            DiasPE = 0

            If DiasMes = 31 And Mid(sPeriodo.Categoria, 1, 1) = "Q" And sPeriodo.IsMesFin = True And Mid(sTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DiasPE = 1 '+1 Conceptos de confianza * 31 dias = se pagan 16 dias * quincena
            End If

            ' Dias_inc takes the whole DAUS total, so incapacity is subtracted here only as part
            ' of DAUS. The Integer assignment rounds fractional totals.
            Dias_inc = sCONCEPTOS("DAUS").Total

            Prov_sar = mTRABAJADOR.SueldoIntegrado

            Prov_sar = Prov_sar * (sPeriodo.Dias + DiasPE - Dias_inc)

            Prov_sar = Prov_sar * 0.02
            sCONCEPTOS("SAR").Total = Prov_sar
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#End Region

    'Ayuda Deportes
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CodigoError As Integer = 0
        Dim sCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim sTrabajador As CLS_TRABAJADORc
        Dim AYDE As Double

        Try

            sCONCEPTOS = mCONCEPTOS
            sTrabajador = mTRABAJADOR

            ' Sets AYDE to a fixed 210 only for an active worker of type "SAB" in company "003"
            ' and branch "043". In every other case AYDE is left untouched, not reset to 0.
            If sTrabajador.Activo Then
                If sTrabajador.TipoTrabajador.Trim = "SAB" Then
                    If sTrabajador.ClaveCompania.Trim = "003" And sTrabajador.ClaveSucursal.Trim = "043" Then
                        sCONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Walks every concept: type "P" with Totaliza adds to PERC, and type "P" with ClaseCon
    ''' "AJUSTE" adds to NOGR. A concept meeting both conditions adds to both, so this must run
    ''' after every perception it sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ConceptoTemp As CLS_CONCEPTO

        Try
            ' Zeroing both accumulators first lets the method run again in the same calculation
            ' without adding on top of an earlier sum.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each ConceptoTemp In mCONCEPTOS
                If ConceptoTemp.TipoConcepto.Trim = "P" And ConceptoTemp.Totaliza Then
                    mCONCEPTOS("PERC").Total += ConceptoTemp.Total
                End If

                If ConceptoTemp.TipoConcepto.Trim = "P" And ConceptoTemp.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += ConceptoTemp.Total
                End If

            Next ConceptoTemp

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same pattern for deductions: DEDU is zeroed, then each type "D" concept with Totaliza adds
    ''' its Total. It therefore belongs after all deduction formulas.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ConceptoTemp As CLS_CONCEPTO

        Try
            mCONCEPTOS("DEDU").Total = 0

            For Each ConceptoTemp In mCONCEPTOS
                If ConceptoTemp.TipoConcepto.Trim = "D" And ConceptoTemp.Totaliza Then
                    mCONCEPTOS("DEDU").Total += ConceptoTemp.Total
                End If
            Next ConceptoTemp

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
