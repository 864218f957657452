' Computes one worker's payroll concepts for a period: employer provisions for IMSS, INFONAVIT,
' aguinaldo, vacations, SAR and vacation premium, plus a pension-fund concept, the 2% payroll-tax
' and IETU bases, the perception and deduction totals, and net pay split by payment type. Every
' concept method takes the worker, the period and the shared concept collection, reads totals that
' earlier concepts left in that collection, and writes its results back into it rather than
' returning a value. The IMSS, INFONAVIT, aguinaldo and SAR provisions each add to COSO, which
' nothing here resets, and each copies its own amount into one of COS1 to COS4. The net-pay method
' reads PERC and DEDU, so those must be computed first. Any exception is shown in a message box
' and swallowed, which leaves earlier assignments in place.
Imports System.Data.SqlClient
Imports PROCNOM_ESP.cls_ModuloNegocio
Imports LORVAVEX.ESPIRIT.CLS_PERIODO_FUNC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PERIODO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports VB = Microsoft.VisualBasic


Partial Public Class CLS_PM_PELRIRIO : Implements I_FORMULARIO
#Region "Conceptos"

    ''' <summary>
    ''' Each IMSS contribution is built as base × contributed days × rate/100. The rates come from
    ''' the newest dated rate row, and the risk premium comes from the worker's employer row. The
    ''' sum goes to PIMSP, and two of its parts are also exposed as PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
Dim mPTR As CLS_PERIODO = mPERIODO
Dim mCR01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
Dim mTrab  = mTRABAJADOR
            ' The base is the daily UMA only when the concept's AplicaUma is exactly "SI",
            ' otherwise the minimum wage. With a base of 100, SMB is 2500 (the 25× ceiling used
            ' below) and VT is 300 (the 3× threshold for the excess fee).
            Dim UMA As Double = IIf(mCR01("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SMB As Double = UMA * 25
            Dim VT As Double = UMA * 3
            Dim mDRs() As DataRow
            Dim mDR As DataRow
            ' Periods whose category starts with "S" count one extra day. The other provisions
            ' here repeat the same rule.
            Dim SMid As Integer = IIf(Mid(mPTR.Categoria, 1, 1) = "S", 1, 0)
            Dim DN2 As Integer = 0
            Dim DINCAP As Integer
            Dim mDMe As Integer = Date.DaysInMonth(Year(mPTR.FechaInicial), Month(mPTR.FechaInicial))
            Dim FIMSSb As Integer = 0

            'buscar el ultimo porcentaje que se actualizo
            mDRs = dbPORCIMSS.Select("FECHA<='" & mPTR.FechaFinal & "'", "FECHA DESC")
            Dim ENFEMA As Double = 0.0      'enfermedad maternidad
            Dim ENFMEXC As Double = 0.0      'enfermedad maternidad excendente
            Dim PRENDIN As Double = 0.0     'prestaciones en dinero
            Dim INVALVIDA As Double = 0.0   'invalidez y vida
            Dim GUARDERIA As Double = 0.0   'guarderia
            Dim IMSSPATRON As Double = 0.0   'imss
            Dim RELAPLAZ As Double = 0.0    'retiro, cesantia y vejez
            Dim RETIRO As Double = 0.0
            Dim CESVEJ As Double = 0.0
            Dim AFINFON As Double = 0.0
            ' With no rate row dated up to the period's end, every rate stays 0 and the provision comes out 0.
            If mDRs.Length > 0 Then
                mDR = mDRs(0)
                ENFEMA = mDR("cfp")          'enfermedad
                ENFMEXC = mDR("cpp")         'enfermedad maternidad excendente
                PRENDIN = mDR("pdp")         'prestaciones en dinero
                INVALVIDA = mDR("crpp")       'invalidez y vida
                IMSSPATRON = mDR("ivp")       'invalidez y vida patron
                GUARDERIA = mDR("guard")      'guarderia
                RELAPLAZ = mDR("ivst")        'retiro cesantia y vejez
                RETIRO = IIf(Not IsDBNull(mDR("retiro")), mDR("retiro"), 0)       'retiro
                CESVEJ = IIf(Not IsDBNull(mDR("cvp")), mDR("cvp"), 0)             'cesantia en vejez
                AFINFON = IIf(Not IsDBNull(mDR("APINF")), mDR("APINF"), 0)       'APOR. INFONAVIT

            End If
            'buscar el patron al trabajador, prima de riesgo
            Dim RIESGOS As Double = 0.0
            ' FIMSSb takes the DINCAP total and DINCAP becomes DAUS minus it, so FIMSSb + DINCAP
            ' equals the DAUS total. With DAUS 3 and DINCAP 1, the sickness terms drop 1 day and
            ' the terms subtracting both drop 3.
            DINCAP = mCR01("DAUS").Total - mCR01("DINCAP").Total
            FIMSSb = mCR01("DINCAP").Total
            ' Only the first matching employer row supplies the risk premium. With no row the
            ' premium is 0 and RPT comes out 0.
            mDRs = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            'buscar por relacion laboral que es esta clave, que el prima se buscar por patron
            If mDRs.Length > 0 Then
                mDR = mDRs(0)
                RIESGOS = mDR("RIESGO_TRABAJO")
            Else
                RIESGOS = 0.0
            End If
            'ENFERMEDAD MATERNIDAD
            Dim Pension As Double
            Dim CPP As Double
            Dim IMSSp As Double
            Dim RPT As Double
            Dim PRESTAC As Double
            Dim RELACT As Double
            Dim GASTMEDIC As Double
            Dim APORINF As Double
            Dim CVENFIC As Double

            ' This part uses the UMA, not the worker's salary, as its base. With UMA 100, 15 days,
            ' SMid 0, FIMSSb 1 and a rate of 20: 100 × 14 × 0.2 = 280.
            Pension = UMA * (mPTR.Dias + SMid + DN2 - FIMSSb) * (ENFEMA / 100)
            'cuotas patronales
            If mTRABAJADOR.SueldoIntegrado > VT Then
                CPP = (mTRABAJADOR.SueldoIntegrado - VT) * (mPTR.Dias + SMid + DN2 - FIMSSb) * (ENFMEXC / 100)
            Else
                CPP = 0
            End If
            'prestaciones en dinero
            PRESTAC = mTRABAJADOR.SueldoIntegrado * (mPTR.Dias + SMid + DN2 - FIMSSb) * (PRENDIN / 100)
            'invalidez y vida 
            IMSSp = mTRABAJADOR.SueldoIntegrado * (mPTR.Dias + SMid + DN2 - FIMSSb) * (INVALVIDA / 100)

            'prima de riesgo
            RPT = mTRABAJADOR.SueldoIntegrado * (mPTR.Dias + SMid + DN2 - (FIMSSb + DINCAP)) * (RIESGOS / 100)
            'retiro y cesantia
            If mTRABAJADOR.SueldoIntegrado >= SMB Then
                RELACT = (UMA * RELAPLAZ) * (mPTR.Dias + SMid - (FIMSSb + DINCAP)) * (IMSSPATRON / 100)
            Else
                RELACT = mTRABAJADOR.SueldoIntegrado * (mPTR.Dias + SMid + DN2 - (FIMSSb + DINCAP)) * (IMSSPATRON / 100)
            End If
            GASTMEDIC = mTRABAJADOR.SueldoIntegrado * (mPTR.Dias + SMid + DN2 - (FIMSSb + DINCAP)) * (GUARDERIA / 100)
            'APORT. INFONAVIT
            If mTRABAJADOR.SueldoIntegrado >= SMB Then
                ' The same 25-UMA switch picks the base for APORINF, which uses the cvp rate.
                APORINF = (UMA * RELAPLAZ) * (mPTR.Dias + SMid + DN2 - (FIMSSb + DINCAP)) * (CESVEJ / 100)
                CVENFIC = (UMA * RELAPLAZ) * (mCR01("DNOM").Total + mCR01("SEPD").Total + mCR01("DPEND").Total + DN2) * (AFINFON / 100)
            Else
                APORINF = mTRABAJADOR.SueldoIntegrado * (mPTR.Dias + SMid + DN2 - (FIMSSb + DINCAP)) * (CESVEJ / 100)
                CVENFIC = mTRABAJADOR.SueldoIntegrado * (mCR01("DNOM").Total + mCR01("SEPD").Total + mCR01("DPEND").Total + DN2) * (AFINFON / 100)
            End If

            ' PROIV and PROCV hold single parts of the IMSS sum. PIMSP adds all eight parts, and
            ' COSO accumulates PIMSP while COS1 is overwritten.
            mCR01("PROIV").Total = RELACT
            mCR01("PROCV").Total = APORINF
            mCR01("PIMSP").Total = Pension + CPP + PRESTAC + IMSSp + RPT + RELACT + GASTMEDIC + APORINF
            mCR01("COSO").Total += mCR01("PIMSP").Total
            mCR01("COS1").Total = mCR01("PIMSP").Total
        Catch ex As Exception
            ' On an error the function returns Nothing, and any totals assigned before the failure
            ' are kept.
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The INFONAVIT provision is 5% of the integrated salary per contributed day. Days are period
    ''' days plus SMid plus the adjustment day, minus the DAUS absences. Salary 400, 15 days,
    ''' adjustment 1, DAUS 2 gives 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCR01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPTR As CLS_PERIODO = mPERIODO
            Dim SMid As Integer = IIf(Mid(mPTR.Categoria, 1, 1) = "S", 1, 0)
            Dim DN2 As Integer
            Dim mDMe As Integer = Date.DaysInMonth(Year(mPTR.FechaInicial), Month(mPTR.FechaInicial))
            Dim mAproxConf As Integer = 0

            ' One extra day is added only when all of these hold: a 31-day month, a category
            ' starting with "Q", a period flagged as month end, a worker type starting with "C",
            ' and PagoConfianza on. VB's And evaluates every condition.
            If mDMe = 31 And Mid(mPTR.Categoria, 1, 1) = "Q" And mPTR.IsMesFin = True And Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then mAproxConf = 1

            DN2 = mCR01("DAUS").Total
            mCR01("PINFP").Total = mTRAB.SueldoIntegrado * (mPTR.Dias + SMid + mAproxConf - DN2) * 0.05
            mCR01("COSO").Total += mCR01("PINFP").Total
            mCR01("COS2").Total = mCR01("PINFP").Total
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The aguinaldo provision prorates the yearly aguinaldo days by paid days over 365. Paid days
    ''' come from DNOM, SEPD and DPEND plus the adjustment day, and the daily salary is applied
    ''' last. Fifteen days, 15 paid days and salary 300 give 15/365 × 15 × 300 ≈ 184.93.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCR01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB = mTRABAJADOR
            Dim mPTR As CLS_PERIODO = mPERIODO
            Dim SMid As Integer = IIf(Mid(mPTR.Categoria, 1, 1) = "S", 1, 0)
            Dim mDMe As Integer = Date.DaysInMonth(Year(mPTR.FechaInicial), Month(mPTR.FechaInicial))
            Dim mAproxConf As Integer = 0

            If mDMe = 31 And Mid(mPTR.Categoria, 1, 1) = "Q" And mPTR.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then mAproxConf = 1


            Dim mDRs() As DataRow
            ' Seniority counts completed anniversaries plus one. A hire in December with a period
            ' ending the next January gives 1.
            Dim mANTI As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The row is chosen by worker type and seniority year. When no row matches, mMonto
            ' stays 0 and AGUI is set to 0.
            mDRs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTI & "'")
            Dim mDiasA As Integer
            Dim mMonto As Double
            If mDRs.Length > 0 Then
                mDiasA = mDRs(0).Item("dias_aguinaldo")
                mMonto = (mDiasA / 365) * (mCR01("DNOM").Total + mCR01("SEPD").Total + mCR01("DPEND").Total + mAproxConf) * mTRABAJADOR.SueldoDiario
            End If
            mCR01("AGUI").Total = mMonto
            mCR01("COSO").Total += mCR01("AGUI").Total
            mCR01("COS3").Total = mCR01("AGUI").Total
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This follows the aguinaldo calculation but uses dias_vacaciones. It only sets PVAC, adding
    ''' nothing to COSO or any COS slot.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCR01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB = mTRABAJADOR
            Dim mPTR As CLS_PERIODO = mPERIODO
            Dim SMid As Integer = IIf(Mid(mPTR.Categoria, 1, 1) = "S", 1, 0)
            Dim mDMe As Integer = Date.DaysInMonth(Year(mPTR.FechaInicial), Month(mPTR.FechaInicial))
            Dim mAproxConf As Integer = 0

            If mDMe = 31 And Mid(mPTR.Categoria, 1, 1) = "Q" And mPTR.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then mAproxConf = 1

            Dim mDRs() As DataRow
            Dim mANTI As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mDRs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTI & "'")
            Dim mDiasV As Integer
            Dim mMonto As Double
            If mDRs.Length > 0 Then
                mDiasV = mDRs(0).Item("dias_vacaciones")
                mMonto = (mDiasV / 365) * (mCR01("DNOM").Total + mCR01("SEPD").Total + mCR01("DPEND").Total + mAproxConf) * mTRABAJADOR.SueldoDiario
            End If
            mCR01("PVAC").Total = mMonto
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR is 2% of the integrated salary per day, after adding the adjustment day and subtracting
    ''' DAUS absences. Unlike the other provisions it adds no extra day for "S" categories.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCR01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB = mTRABAJADOR
            Dim mPTR As CLS_PERIODO = mPERIODO
            Dim mDMe As Integer = Date.DaysInMonth(Year(mPTR.FechaInicial), Month(mPTR.FechaInicial))
            Dim mAproxConf As Integer = 0

            If mDMe = 31 And Mid(mPTR.Categoria, 1, 1) = "Q" And mPTR.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then mAproxConf = 1

            Dim DN2 As Integer = mCR01("DAUS").Total
            Dim VSAR As Double = mTRABAJADOR.SueldoIntegrado * (mPTR.Dias + mAproxConf - DN2) * 0.02
            mCR01("SAR").Total = VSAR
            mCR01("COSO").Total += mCR01("SAR").Total
            mCR01("COS4").Total = mCR01("SAR").Total
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The pension-fund concept is filled only for workers flagged EsPagadora. For any other worker
    ''' ASIM is left untouched.
    ''' </summary>
    Public Function c_FPEN_FONDO_PENSION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCR01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPE As CLS_PERIODO = mPERIODO


            If mTR.EsPagadora = True Then
                Dim gc_LimiteFP As Double = gPARAMS02.UMA_Diario * 30.4 * 15
                gc_LimiteFP = gc_LimiteFP / mPE.SecuenciasMes
                ' The monthly salary is split evenly across the month's payroll sequences. With
                ' 20000 and 2 sequences, each run gets 10000.
                Dim mSueldoMensual As Double = mTR.SueldoMensual / mPE.SecuenciasMes

                Dim mExentoFP As Double = mCR01("01").Total + mCR01("02").Total

                If mCR01("ASIM").Capturado Then
                    mCR01("ASIM").Total = mCR01("ASIM").Cap1
                Else
                    ' ASIM is that share minus concepts 01 and 02, unless a captured amount
                    ' overrides it. From 10000 with 6000 already paid, ASIM is 4000.
                    mCR01("ASIM").Total = mSueldoMensual - mExentoFP
                End If

                ' A positive ASIM is fully taxable. A zero or negative ASIM keeps its previous
                ' Exento and Gravado values.
                If mCR01("ASIM").Total > 0 Then
                    mCR01("ASIM").Exento = 0
                    mCR01("ASIM").Gravado = mCR01("ASIM").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_FPEN_FONDO_PENSION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The vacation-premium provision is the prorated vacation pay times the row's premium
    ''' percentage. Ten days, 15 paid days, salary 300 and 25% give 10/365 × 15 × 300 × 0.25 ≈
    ''' 30.82, with no adjustment day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCR01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SMid As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim mDRs() As DataRow
            Dim mANTI As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mDRs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTI & "'")
            Dim mDiasV As Integer
            Dim mMonto As Double
            Dim mPorcen As Double
            If mDRs.Length > 0 Then
                mDiasV = mDRs(0).Item("dias_vacaciones")
                mPorcen = mDRs(0).Item("porcentaje_prima")
                mMonto = (mDiasV / 365) * (mCR01("DNOM").Total + mCR01("SEPD").Total + mCR01("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorcen / 100)
            End If
            mCR01("PROPV").Total = mMonto

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 2%SN, B2%N and BIETU are zeroed first, so repeated runs rebuild them from scratch instead of
    ''' adding twice.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mCON_STR As String
        Dim mCR01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            mCR01("2%SN").Total = 0
            mCR01("B2%N").Total = 0
            mCR01("BIETU").Total = 0

            'Para todos los conceptos que aplican en 2% sobre nomina
            For Each mCONCEPTO In mCONCEPTOS

                mCON_STR = mCONCEPTO.Clave.Trim & ","

                ' The product is nonzero only when "key," occurs in Conceptos2pSn, the concept is
                ' a perception, its total is nonzero and it totalizes. Any factor of 0 skips the
                ' concept.
                If InStr(gPARAMS02.Conceptos2pSn, mCON_STR) * IIf(mCONCEPTO.TipoConcepto.Trim = "P", 1, 0) * IIf(mCONCEPTO.Total = 0, 0, 1) * IIf(mCONCEPTO.Totaliza = True, 1, 0) Then

                    ' B2%N keeps the untaxed base, and 2%SN keeps the base times the configured
                    ' rate.
                    mCR01("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCR01("B2%N").Total += mCONCEPTO.Total

                End If

                'BASE IETU
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCON_STR) Then
                    ' The IETU base matches the whole key in the comma-separated list and adds
                    ' concepts of any type.
                    mCR01("BIETU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PERC sums totalizing perceptions. NOGR sums perceptions of class AJUSTE whether or not they
    ''' totalize, so one concept can feed both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                'Percepciones y Para las que sí totaliza
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If

                'Percepciones que no gravan ajuste al neto
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DEDU is rebuilt from every totalizing deduction. c_CHEQ_NOMINA_ELECTRONICA2_ reads it right
    ''' after PERC.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTOS("DEDU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                'Deducciones y Para las que sí totaliza
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If


            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must already be computed for this period.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCR01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPE As CLS_PERIODO = mPERIODO

            Dim mContSek As Integer
            Dim mNETO As Double = mCR01("PERC").Total - mCR01("DEDU").Total

            ' An overdraft record is created only when deductions are nonzero. SGIRO then takes
            ' the size of a negative net, so PERC 5000 and DEDU 5600 give SGIRO 600.
            If mCR01("DEDU").Total <> 0 Then
                mContSek = CLS_CONCEPTO.CreaSobreGiro(mTR.Clave.Trim, mPE.SecuenciaActual, mNETO, mPE.Clave.Trim)
                If mNETO < 0 Then
                    Dim mNETO2 As Double = mNETO * (-1)
                    mCR01("SGIRO").Total = mNETO2
                Else
                    mCR01("SGIRO").Total = 0
                End If

            End If

            ' A captured SGIRO amount replaces the computed one, even when there were no
            ' deductions.
            If mCR01("SGIRO").Capturado Then mCR01("SGIRO").Total = mCR01("SGIRO").Cap1


            'Pago del trabajador FLUJO

            mCR01("CHEQ").Total = 0
            mCR01("TOTA").Total = 0
            mCR01("TARJ").Total = 0


            ' The net, which can be negative, goes to exactly one of TARJ, CHEQ or TOTA based on
            ' the payment type compared in upper case. Any other payment type leaves all three at
            ' 0.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCR01("TARJ").Total = mNETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCR01("CHEQ").Total = mNETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCR01("TOTA").Total = mNETO
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only the three payment concepts are cleared, so no net is paid out. Every other total is
    ''' left as it was.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Funciones"

    ''' <summary>
    ''' The taxable part (Total minus Exento) is added to PGR1, PGR2 or PGR3 for regulation codes
    ''' 80, 86 and 79. Other codes add nothing, and the targets are never reset here.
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



#End Region

End Class
