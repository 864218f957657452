' Computes payroll concept totals for one worker in one period: employer provisions, the sums of
' perceptions and deductions, a payroll-percentage base, and the net pay routed by payment type.
' Each public function takes the worker, the period and the concept collection. It reads other
' concepts' Total values, gPARAMS02 and global DataTables, then writes its result into the Total
' of named concepts, returning no value. Call order matters: the provisions read day counts such
' as DAUS, DINCAP, DNOM, SEPD and DPEND, and c_CHEQ reads PERC and DEDU, so those must be filled
' first. Each function catches its own exceptions and shows them in a message box, so a failure
' skips the rest of that function without stopping the caller.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports MinetraCore
Imports MinetraLogic
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_BDCONSUL
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_TALVITIA
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
  
    ''' <summary>
    ''' Builds the PIMSP provision as the sum of eight parts, each a salary times a day count times
    ''' a percentage rate. Two of those parts are also copied into PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mPERI As CLS_PERIODO
            Dim mCONS As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            Dim SueldoMaximo As Double
            Dim MaxSueldoCot As Double
            Dim MaxSueldoGuarderia As Double
            Dim dtPORCIMSS As System.Data.DataRow()
            Dim dtPORCIMSS1 As System.Data.DataRow

            Dim cfp As Double
            Dim cpp As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim riesp As Double
            Dim ivp As Double
            Dim guardp As Double
            Dim ivs As Double
            Dim retiro As Double
            Dim cvp As Double
            Dim APINF As Double

            Dim pcyep As Double
            Dim pipmsp As Double
            Dim psarp As Double
            Dim pcvp As Double
            Dim priesgop As Double
            Dim pguar3p As Double
            Dim pinfnv As Double
            Dim pssvp As Double
            Dim papinfp As Double
            Dim dias_completos As Integer
            Dim dias_incapacidad As Integer

            Dim CapturaNoIntegrables As Integer
            Dim PagoConfianza As Integer

            mPERI = mPERIODO
            mCONS = mCONCEPTOS
            mTRAB = mTRABAJADOR

            ' The daily base is the UMA or the minimum wage, chosen by the PIMSP AplicaUma flag.
            ' With a base of 100, the contribution cap is 2500 (25×) and the guarderia threshold
            ' is 300 (3×).
            SueldoMaximo = IIf(mCONS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            MaxSueldoCot = SueldoMaximo * 25
            MaxSueldoGuarderia = SueldoMaximo * 3

            ' A period category starting with "S" adds one day to every day count below.
            If Mid(mPERI.Categoria, 1, 1) = "S" Then
                PagoConfianza = 1
            Else
                PagoConfianza = 0
            End If

            Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
            ' Ahora pagamos 31 del mes siempre
            CapturaNoIntegrables = 0

            ' Rates come from the newest row dated on or before the period's start date
            ' (FechaInicial). With no row, every rate stays 0.
            dtPORCIMSS = dbPORCIMSS.Select("FECHA<=#" & mPERI.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If dtPORCIMSS.Length > 0 Then
                dtPORCIMSS1 = dtPORCIMSS(0)

                cfp = dtPORCIMSS1("cfp")
                cpp = dtPORCIMSS1("cpp")
                pdp = dtPORCIMSS1("pdp")
                crpp = dtPORCIMSS1("crpp")
                ivp = dtPORCIMSS1("ivp")
                guardp = dtPORCIMSS1("guard")
                ivs = dtPORCIMSS1("ivst")
                ' Only these three columns tolerate DBNull and fall back to 0. A DBNull in any
                ' other column throws on conversion, and PIMSP is left unchanged.
                retiro = IIf(Not IsDBNull(dtPORCIMSS1("retiro")), dtPORCIMSS1("retiro"), 0)
                cvp = IIf(Not IsDBNull(dtPORCIMSS1("cvp")), dtPORCIMSS1("cvp"), 0)
                APINF = IIf(Not IsDBNull(dtPORCIMSS1("APINF")), dtPORCIMSS1("APINF"), 0)
            End If

            ' The two counts add up to DAUS. For example, DAUS 5 and DINCAP 2 give
            ' dias_incapacidad 3 and dias_completos 2. The first four parts subtract only DINCAP
            ' days, while the later parts subtract all five.
            dias_incapacidad = mCONS("DAUS").Total - mCONS("DINCAP").Total
            dias_completos = mCONS("DINCAP").Total

            ' The risk rate comes from the first row for the worker's key in gdtREgPATRONALES.
            ' With no row, that part is 0.
            dtPORCIMSS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dtPORCIMSS.Length > 0 Then
                dtPORCIMSS1 = dtPORCIMSS(0)
                riesp = dtPORCIMSS1("RIESGO_TRABAJO")
            Else
                riesp = 0
            End If

            ' This part uses the daily base, not the worker's salary. With base 100, Dias 15, an
            ' "S" category and DINCAP 0, it is 100 × 16 × cfp/100.
            pcyep = SueldoMaximo * (mPERI.Dias + PagoConfianza + CapturaNoIntegrables - (dias_completos)) * (cfp / 100)

            ' Only the salary above three times the base is charged. With SueldoIntegrado 400 and
            ' base 100, the charged excess is 100 per day.
            If mTRABAJADOR.SueldoIntegrado > MaxSueldoGuarderia Then
                pipmsp = ((mTRABAJADOR.SueldoIntegrado - MaxSueldoGuarderia) * (mPERI.Dias + PagoConfianza + CapturaNoIntegrables - (dias_completos))) * (cpp / 100)
            Else
                pipmsp = 0
            End If

            psarp = (mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + PagoConfianza + CapturaNoIntegrables - (dias_completos))) * (pdp / 100)
            pcvp = (mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + PagoConfianza + CapturaNoIntegrables - (dias_completos))) * (crpp / 100)

            priesgop = (mTRABAJADOR.SueldoIntegrado * ((mPERI.Dias + PagoConfianza + CapturaNoIntegrables) -
                (dias_completos + dias_incapacidad))) * (riesp / 100)

            ' At or above the 25× cap, the salary is replaced by SueldoMaximo × ivs.
            ' CapturaNoIntegrables is not in this day count, but since it is 0 the count matches
            ' the other branch.
            If mTRABAJADOR.SueldoIntegrado >= MaxSueldoCot Then
                pinfnv = ((SueldoMaximo * ivs) * (
                    (mPERI.Dias + PagoConfianza) -
                    (dias_completos + dias_incapacidad)
                )) * (ivp / 100)
            Else
                pinfnv = (((mTRABAJADOR.SueldoIntegrado) * ((mPERI.Dias + PagoConfianza + CapturaNoIntegrables) -
                    (dias_completos + dias_incapacidad)))) * (ivp / 100)
            End If


            pguar3p = (mTRABAJADOR.SueldoIntegrado * ((mPERI.Dias + PagoConfianza + CapturaNoIntegrables) -
                (dias_completos + dias_incapacidad
                ))) * (guardp / 100)

            ' The same cap applies to pssvp and papinfp. papinfp counts days as DNOM + SEPD +
            ' DPEND instead of the period days minus absences.
            If mTRABAJADOR.SueldoIntegrado >= MaxSueldoCot Then
                pssvp = ((SueldoMaximo * ivs) *
                        (
                    (mPERI.Dias + PagoConfianza + CapturaNoIntegrables) -
                    (dias_completos + dias_incapacidad)
                )
                    ) * (cvp / 100)
                papinfp = (SueldoMaximo * ivs) *
                    (mCONS("DNOM").Total + mCONS("SEPD").Total + mCONS("DPEND").Total + CapturaNoIntegrables) *
                    (APINF / 100)
            Else
                pssvp = (((mTRABAJADOR.SueldoIntegrado) * ((mPERI.Dias + PagoConfianza + CapturaNoIntegrables) -
                    (dias_completos + dias_incapacidad)))) * (cvp / 100)
                papinfp = mTRABAJADOR.SueldoIntegrado *
                    (mCONS("DNOM").Total + mCONS("SEPD").Total + mCONS("DPEND").Total + CapturaNoIntegrables) *
                    (APINF / 100)
            End If

            ' All three totals are written only after every part is computed, so an earlier
            ' exception leaves PIMSP, PROIV and PROCV as they were.
            mCONS("PROIV").Total = pinfnv
            mCONS("PROCV").Total = pssvp

            mCONS("PIMSP").Total = (pcyep + pipmsp + psarp + pcvp + priesgop + pinfnv + pguar3p + pssvp)

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    '' Calcula el infonavi de la nomina
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONS As CLS_COLLECTION_CONCEPTOS
            Dim mPERI As CLS_PERIODO
            Dim dias_completos As Integer
            Dim PagoConfianza As Integer
            Dim PagoDia31 As Integer

            mTRAB = mTRABAJADOR
            mCONS = mCONCEPTOS
            mPERI = mPERIODO

            If Mid(mPERI.Categoria, 1, 1) = "S" Then
                PagoConfianza = 1
            Else
                PagoConfianza = 0
            End If

            '///////////////
            Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
            PagoDia31 = 0
            ' Adds one day when the start month has 31 days, the category starts with "Q", the
            ' period closes the month, the worker type starts with "C" and gPARAMS02.PagoConfianza
            ' is set. A category cannot start with both "S" and "Q", so at most one extra day
            ' applies.
            If DiasMes = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" _
                And mPERI.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" _
                And gPARAMS02.PagoConfianza Then
                PagoDia31 = 1
            End If
            '//////////////

            dias_completos = CInt(mCONS("DAUS").Total)

            mCONS("PINFP").Total = mTRAB.SueldoIntegrado * (mPERI.Dias + PagoConfianza + PagoDia31 - dias_completos) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Provisions the aguinaldo as a share of the yearly entitlement, scaled by the days worked in
    ''' the period and the daily salary.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONS As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPERI As CLS_PERIODO
            Dim dtTIPOSINTEGRACION As System.Data.DataRow()
            Dim antiguedad As Integer
            Dim dias_aguinaldo As Integer
            Dim aguinaldo As Double
            Dim PagoConfianza As Integer

            mCONS = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPERI = mPERIODO

            If Mid(mPERI.Categoria, 1, 1) = "S" Then
                PagoConfianza = 1
            Else
                PagoConfianza = 0
            End If

            '///////////////
            Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
            ' The value set from the "S" category is overwritten here, so only the 31-day rule
            ' below can add a day to this provision.
            PagoConfianza = 0
            If DiasMes = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" _
                And mPERI.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" _
                And gPARAMS02.PagoConfianza Then
                PagoConfianza = 1
            End If
            '//////////////

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Seniority is the completed years plus one, so the year in progress is used: 2
            ' completed years look up antiguedad 3. The row must also match the trimmed worker
            ' type.
            dtTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            ' With no matching row, aguinaldo stays 0, and AGUI is still overwritten with 0.
            If dtTIPOSINTEGRACION.Length > 0 Then
                dias_aguinaldo = dtTIPOSINTEGRACION(0)("dias_aguinaldo")
                ' With 15 aguinaldo days, DNOM + SEPD + DPEND = 15, no extra day and SueldoDiario
                ' 300, the result is 15/365 × 15 × 300 ≈ 184.93.
                aguinaldo = (dias_aguinaldo / 365) * (mCONS("DNOM").Total + mCONS("SEPD").Total + mCONS("DPEND").Total + PagoConfianza) * mTRABAJADOR.SueldoDiario
            End If
            mCONS("AGUI").Total = aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Provisions vacation pay the same way as the aguinaldo, using dias_vacaciones from the same
    ''' seniority and worker-type table.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONS As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPERI As CLS_PERIODO
            Dim dtTIPOSINTEGRACION As System.Data.DataRow()
            Dim antiguedad As Integer
            Dim dias_vacaciones As Integer
            Dim prov_vacaciones As Double
            Dim PagoConfianza As Integer

            mCONS = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPERI = mPERIODO

            If Mid(mPERI.Categoria, 1, 1) = "S" Then
                PagoConfianza = 1
            Else
                PagoConfianza = 0
            End If

            '///////////////
            Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
            ' As in the aguinaldo provision, the "S" category value is discarded and only the
            ' 31-day rule can add a day.
            PagoConfianza = 0
            If DiasMes = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" _
                And mPERI.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" _
                And gPARAMS02.PagoConfianza Then
                PagoConfianza = 1
            End If
            '//////////////

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dtTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If dtTIPOSINTEGRACION.Length > 0 Then
                dias_vacaciones = dtTIPOSINTEGRACION(0)("dias_vacaciones")
                ' With 12 vacation days, 15 days worked and SueldoDiario 300, the result is 12/365
                ' × 15 × 300 ≈ 147.95. With no table row, PVAC is set to 0.
                prov_vacaciones = (dias_vacaciones / 365) * (mCONS("DNOM").Total + mCONS("SEPD").Total + mCONS("DPEND").Total + PagoConfianza) * mTRABAJADOR.SueldoDiario
            End If
            mCONS("PVAC").Total = prov_vacaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Charges 2% of SueldoIntegrado over the period days, plus the 31-day extra, minus DAUS. No
    ''' "S" category day is added here. For example, 200 × 15 × 0.02 = 60.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONS As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPERI As CLS_PERIODO
            Dim pfsar As Double
            Dim dias_incapacidad As Integer
            Dim PagoConfianza As Integer

            mCONS = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPERI = mPERIODO

            '///////////////
            Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
            PagoConfianza = 0
            If DiasMes = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" _
                And mPERI.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" _
                And gPARAMS02.PagoConfianza Then
                PagoConfianza = 1
            End If
            '//////////////

            dias_incapacidad = mCONS("DAUS").Total

            pfsar = (mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + PagoConfianza - dias_incapacidad)) * 0.02

            mCONS("SAR").Total = pfsar

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Provisions the vacation premium as the vacation provision multiplied by the row's
    ''' porcentaje_prima. The premium counts only DNOM + SEPD + DPEND, with no extra day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONS As CLS_COLLECTION_CONCEPTOS
            Dim antiguedad As Integer
            Dim dias_vacaciones As Integer
            Dim porcentaje_prima As Double
            Dim provision_vacaciones As Double
            Dim dtTIPOSINTEGRACION As System.Data.DataRow()
            Dim PagoConfianza As Integer

            mCONS = mCONCEPTOS

            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                PagoConfianza = 1
            Else
                PagoConfianza = 0
            End If

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dtTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If dtTIPOSINTEGRACION.Length > 0 Then
                dias_vacaciones = dtTIPOSINTEGRACION(0)("dias_vacaciones")
                porcentaje_prima = dtTIPOSINTEGRACION(0)("porcentaje_prima")
                ' With 12 vacation days, 15 days, SueldoDiario 300 and porcentaje_prima 25, the
                ' result is about 147.95 × 0.25 ≈ 36.99. With no row, PROPV becomes 0.
                provision_vacaciones = (dias_vacaciones / 365) * (mCONS("DNOM").Total + mCONS("SEPD").Total + mCONS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
            End If
            mCONS("PROPV").Total = provision_vacaciones

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Accumulates the 2%SN charge and its base B2%N from listed perceptions, and the BIETU base
    ''' from listed concepts, in one pass over the collection.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim lCadena As String

            ' The loop only adds, so these three totals are cleared first to keep a second call
            ' from doubling them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' The key and Conceptos2pSn are both bounded by commas, so "1" does not match
                ' inside "21", and the last key in the list needs no trailing comma.
                lCadena = mCONCEPTO.Clave.Trim & ","
                ' A listed perception counts only if it totalizes and is nonzero. Each match adds
                ' Total × _2PorcientoSobreNomina to 2%SN and the untouched Total to B2%N.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & lCadena) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                ' This match has no type or Totaliza filter, so any concept whose key is listed
                ' counts, deductions included.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sums totalizing perceptions into PERC. It also sums AJUSTE-class perceptions into NOGR,
    ''' whether or not they totalize, so one concept can count in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            ' Both totals are cleared first because the loop accumulates with +=.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total 
                End If
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sums totalizing deductions into DEDU after clearing it. c_CHEQ reads this total, so this
    ''' must run before it.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Computes net pay as PERC minus DEDU, records an overdraft when deductions exist, and writes
    ''' the net into the payment concept that matches the worker's TipoPago.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONS As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPERI As CLS_PERIODO
            Dim mSgiro As Double
            Dim mPAgo As Double
            Dim mRet As Integer

            mCONS = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPERI = mPERIODO

            mPAgo = mCONS("PERC").Total - mCONS("DEDU").Total
            ' The overdraft path runs only when DEDU is nonzero, and CreaSobreGiro is called even
            ' when the net is positive. With PERC 1000 and DEDU 1200 the net is -200 and SGIRO
            ' becomes 200. With DEDU 0, SGIRO keeps its prior Total.
            If mCONS("DEDU").Total <> 0 Then
                mRet = CLS_CONCEPTO.CreaSobreGiro(mTRAB.Clave.Trim, mPERI.SecuenciaActual, mPAgo, mPERI.Clave.Trim)
                If mPAgo < 0 Then
                    mSgiro = mPAgo * -1
                    mCONS("SGIRO").Total = mSgiro
                Else
                    mCONS("SGIRO").Total = 0
                End If
            End If

            ' A captured SGIRO takes priority over the computed amount and uses Cap1.
            If mCONS("SGIRO").Capturado Then
                mCONS("SGIRO").Total = mCONS("SGIRO").Cap1
            End If

            ' All three payment totals are cleared, so at most one receives the net. An
            ' unrecognised TipoPago leaves all three at 0. The net is written as computed, so a
            ' negative net stays negative.
            mCONS("CHEQ").Total = 0
            mCONS("TOTA").Total = 0
            mCONS("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCONS("TARJ").Total = mPAgo
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONS("CHEQ").Total = mPAgo
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCONS("TOTA").Total = mPAgo
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Clears only the three payment totals. Every other concept keeps its value.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the taxable part (Total − Exento) to PGR1, PGR2 or PGR3 for Reglamento 80, 86 or 79,
    ''' and ignores other values. It only adds, so calling it twice for the same concept adds twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills zero-valued perceptions from their captured amounts and resets their exempt and taxed
    ''' split. Perceptions that already have a nonzero Total are left entirely unchanged.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' The first nonzero of Cap1, Cap2 and Cap3, in that order, becomes the Total.
                    ' If all three are zero, the Total stays 0.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If

                    ' This reset also applies to uncaptured perceptions. The Total is fully taxed
                    ' only when ClaseCon equals "NORMAL", compared without trimming.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

End Class
