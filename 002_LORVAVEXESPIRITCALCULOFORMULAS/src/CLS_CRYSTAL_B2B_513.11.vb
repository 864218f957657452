' Computes payroll concepts for one worker in one period. It covers day counts (special leave,
' rest, incapacity), employer provisions (IMSS, INFONAVIT, aguinaldo, vacations, vacation premium,
' SAR), a fixed sports aid, the perception and deduction totals, and the net amount split by
' payment type. Each method reads the worker, the period and totals already stored in mCONCEPTOS,
' then writes its result into the Total of named concepts there, so mCONCEPTOS is the state they
' share. Order matters: PIMSP reads DAUS, DINCAP, DNOM and DPEND; PINFP and SAR read DAUS; the
' aguinaldo and vacation provisions read DNOM and DPEND; the CHEQ methods read PERC and DEDU.
' Every method catches any exception, shows its message in a MessageBox and keeps whatever totals
' it had already written.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_USUARIO
Imports System.Data.OleDb


Partial Public Class CLS_CRYSTAL_B2B_513

    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's absence rows of type PE dated inside the period and stores that count in
    ''' DPE. Each matching row counts as one day, so two rows on the same date count twice.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim TMPAusentismos As DataTable
            Dim Rows() As DataRow
            Dim FiltroAUs As String
            Dim diasPER As Integer

            With mTRABAJADOR
                TMPAusentismos = .GetAusentismos()
                If TMPAusentismos IsNot Nothing Then

                    'Filtra por el rango de fecha 
                    FiltroAUs = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#)" & " AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('PE'))"
                    ' Both period ends are inclusive: for a period from 01/01 to 01/15, PE rows on
                    ' 01/03 and 01/15 give 2.
                    Rows = TMPAusentismos.Select(FiltroAUs)
                    diasPER = Rows.Length
                End If
            End With
            ' This assignment sits outside the If, so when GetAusentismos returns Nothing diasPER
            ' keeps its default and DPE becomes 0.
            mCONCEPTOS.Item("DPE").Total = diasPER

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' The worker's DiasDescanso is copied as is, with no filtering by the period
                ' dates.
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                'SI TIENE DIAS INCAPACIDAD EN DINCAP LOS PORTELARIA
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    ' A capture wins over the worker's own count: a nonzero Cap1, or Capturado set
                    ' even when Cap1 is 0, is used instead of DiasIncapacidad, so capturing 0
                    ' forces 0 days.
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
    ''' Builds the employer IMSS provision from eight branch amounts. It uses the rate row in force
    ''' at period start, the worker's risk premium, the integrated salary (SueldoIntegrado) and the
    ''' days paid. DINCAP, DAUS, DNOM and DPEND must already hold this period's values.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim gRows() As DataRow
            Dim gPROV_M_IMSS As DataRow

            Dim gSalarioMinDF As Double
            Dim gSUMO_SMG_DF As Double
            Dim gUMA_3 As Double
            Dim gCFP As Double
            Dim gCPP As Double
            Dim gPDP As Double
            Dim gCRPP As Double
            Dim gRIESGO As Double
            Dim gIVP As Double
            Dim gGUARD As Double
            Dim gIVST As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mPrestacionesDinero As Double
            Dim mGMP As Double
            Dim mRT As Double
            Dim gPROIV As Double
            Dim mGuarderias As Double
            Dim gRETIRO As Double
            Dim gCVP As Double
            Dim AntiguedadAPINF As Double

            With mTRABAJADOR

                'PARAMETROS DE NOMINA
                gSalarioMinDF = IIf(mCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' With a base of 100, the upper limit is 2500 and the excess threshold on the next
                ' line is 300.
                gSUMO_SMG_DF = gSalarioMinDF * 25
                gUMA_3 = gSalarioMinDF * 3

                Dim gPROCV As Double
                Dim mANF As Double
                Dim mDiasFaltas As Integer
                Dim mDiasIncap As Integer
                Dim mDiaExtra As Integer
                Dim mCantidadDeDiasDelMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' mDiaExtra stays 0 for the whole method, so every "+ mDiaExtra" term below adds
                ' nothing.
                mDiaExtra = 0

                'PORCENTAJES DEL IMSS
                gRows = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                If gRows.Length > 0 Then
                    gPROV_M_IMSS = gRows(0)
                    'DATOS
                    gCFP = gPROV_M_IMSS("cfp")
                    gCPP = gPROV_M_IMSS("cpp")
                    gPDP = gPROV_M_IMSS("pdp")
                    gCRPP = gPROV_M_IMSS("crpp")
                    gIVP = gPROV_M_IMSS("ivp")
                    gGUARD = gPROV_M_IMSS("guard")
                    gIVST = gPROV_M_IMSS("ivst")

                    gRETIRO = IIf(Not (IsDBNull(gPROV_M_IMSS("retiro"))), gPROV_M_IMSS("retiro"), 0)
                    gCVP = IIf(Not (IsDBNull(gPROV_M_IMSS("cvp"))), gPROV_M_IMSS("cvp"), 0)

                    AntiguedadAPINF = IIf(Not (IsDBNull(gPROV_M_IMSS("APINF"))), gPROV_M_IMSS("APINF"), 0)

                End If

                ' DAUS is treated as including incapacity days, so DAUS 5 with DINCAP 2 gives 3
                ' days of other absences.
                mDiasFaltas = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DINCAP").Total
                mDiasIncap = mCONCEPTOS("DINCAP").Total

                'RIESGO DE TRABAJO DEL REGISTRO PATRONAL
                gRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If gRows.Length > 0 Then
                    ' Only the first register row for the worker's Clave is used; a worker with no
                    ' row gets a risk premium of 0.
                    gPROV_M_IMSS = gRows(0)
                    gRIESGO = gPROV_M_IMSS("RIESGO_TRABAJO")
                Else
                    gRIESGO = 0
                End If

                'CUOTA_FIJA: los dias de incapacidad no pagan cuota fija
                mCuotaFija = gSalarioMinDF * (mPERIODO.Dias + mDiaExtra - mDiasIncap) * (gCFP / 100)

                'EXCEDENTE
                If mTRABAJADOR.SueldoIntegrado > gUMA_3 Then
                    ' Only the part of the integrated salary above three bases pays here: a salary
                    ' of 500 with a base of 100 charges 200 per day.
                    mExcedente = (mTRABAJADOR.SueldoIntegrado - gUMA_3) * (mPERIODO.Dias + mDiaExtra - mDiasIncap) * (gCPP / 100)
                Else
                    mExcedente = 0
                End If

                'PRESTACIONES_DINERO
                mPrestacionesDinero = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDiaExtra - mDiasIncap) * (gPDP / 100)

                'GASTOS_MEDICOS_PENSIONADOS
                mGMP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDiaExtra - mDiasIncap) * (gCRPP / 100)

                'RIESGO_TRABAJO
                mRT = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDiaExtra - (mDiasIncap + mDiasFaltas)) * (gRIESGO / 100)

                'INVALIDEZ_VIDA
                If mTRABAJADOR.SueldoIntegrado >= gSUMO_SMG_DF Then
                    ' At or above 25 bases, the salary is replaced by the base times the ivst
                    ' factor from the rate row, which caps the amount.
                    gPROIV = gSalarioMinDF * gIVST * (mPERIODO.Dias - (mDiasIncap + mDiasFaltas)) * (gIVP / 100)
                Else
                    gPROIV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDiaExtra - (mDiasIncap + mDiasFaltas)) * (gIVP / 100)
                End If

                'GUARDERIAS
                mGuarderias = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDiaExtra - (mDiasIncap + mDiasFaltas)) * (gGUARD / 100)

                'CESANTIA_VEJEZ Y APORTACION INFONAVIT
                If mTRABAJADOR.SueldoIntegrado >= gSUMO_SMG_DF Then
                    ' Same 25-base rule as the disability branch, applied with the cvp rate.
                    gPROCV = gSalarioMinDF * gIVST * (mPERIODO.Dias + mDiaExtra - (mDiasIncap + mDiasFaltas)) * (gCVP / 100)
                    mANF = gSalarioMinDF * gIVST * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + mDiaExtra) * (AntiguedadAPINF / 100)
                Else
                    gPROCV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mDiaExtra - (mDiasIncap + mDiasFaltas)) * (gCVP / 100)
                    mANF = mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + mDiaExtra) * (AntiguedadAPINF / 100)
                End If


                ' PROIV and PROCV are stored on their own and are also part of the PIMSP sum.
                mCONCEPTOS("PROIV").Total = gPROIV
                mCONCEPTOS("PROCV").Total = gPROCV

                ' The total adds the fixed fee, excess, cash benefits, pensioner medical, risk,
                ' disability, nurseries and old-age amounts.
                mCONCEPTOS("PIMSP").Total = mCuotaFija + mExcedente + mPrestacionesDinero + mGMP + mRT + gPROIV + mGuarderias + gPROCV

            End With

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Provides 5% of the integrated salary over the days paid, meaning period days plus the extra
    ''' day minus DAUS. Unlike PIMSP, DAUS is subtracted whole here, incapacity included.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                Dim DIAS_AUS As Integer
                Dim DIAS_A_MES As Integer
                Dim EXTRA_DIA As Integer
                DIAS_A_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                EXTRA_DIA = 0
                ' The extra day applies only when the month has 31 days, the category starts with
                ' Q, the period closes the month, the worker type starts with C and the
                ' PagoConfianza parameter is on. Because And does not short-circuit, every part is
                ' always evaluated.
                If DIAS_A_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then EXTRA_DIA = 1

                With mCONCEPTOS
                    DIAS_AUS = mCONCEPTOS("DAUS").Total
                    ' Example: salary 400, 15 days, extra day 1, DAUS 2 give 400 × 14 × 0.05 =
                    ' 280.
                    .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + EXTRA_DIA - DIAS_AUS)) * 0.05
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Provides the aguinaldo for the days worked (DNOM plus DPEND). It uses the dias_aguinaldo
    ''' value from the integration row that matches the worker type and seniority year.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim AntiguedadTrab As Integer
            Dim rows() As DataRow
            Dim DiasAguinaldos As Integer
            Dim PROAG_x_DIA As Double


            With mCONCEPTOS

                ' Completed years plus one: hired in December with a period ending the next
                ' January gives 0 + 1 = 1.
                AntiguedadTrab = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Seniority is matched as quoted text against antiguedad. There must be a row for
                ' each worker type and year, or the provision becomes 0.
                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntiguedadTrab & "'")
                If rows.Length > 0 Then
                    DiasAguinaldos = rows(0)("dias_aguinaldo")

                    ' Example: 15 aguinaldo days, 15 days worked and a daily salary of 300 give
                    ' 15/365 × 15 × 300 ≈ 184.93.
                    PROAG_x_DIA = (DiasAguinaldos / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

                End If
                ' When no row matched, PROAG_x_DIA keeps its default, so PROAG is set to 0 rather
                ' than left unchanged.
                mCONCEPTOS("PROAG").Total = PROAG_x_DIA

            End With

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like the PROAG provision, but it adds the month-end extra day to the days worked and
    ''' writes the result to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim rows() As DataRow
            Dim DiasAguinaldos As Integer
            Dim PROAG_x_DIA As Double

            With mCONCEPTOS

                Dim AntiguedadTrab As Integer
                Dim DIAS_A_MES As Integer
                Dim EXTRA_DIA As Integer
                DIAS_A_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                EXTRA_DIA = 0
                If DIAS_A_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then EXTRA_DIA = 1


                AntiguedadTrab = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntiguedadTrab & "'")
                If rows.Length > 0 Then
                    DiasAguinaldos = rows(0)("dias_aguinaldo")

                    ' With the extra day, 15 aguinaldo days, 15 + 1 days and a salary of 300 give
                    ' 15/365 × 16 × 300 ≈ 197.26.
                    PROAG_x_DIA = (DiasAguinaldos / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + EXTRA_DIA) * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("AGUI").Total = PROAG_x_DIA

            End With

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Provides vacations with the same seniority lookup and the same extra-day rule, using
    ''' dias_vacaciones instead of aguinaldo days.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim rows() As DataRow
            Dim DiasVacas As Integer
            Dim PROAG_x_DIA As Double

            With mCONCEPTOS

                Dim AntiguedadTrab As Integer
                Dim DIAS_A_MES As Integer
                Dim EXTRA_DIA As Integer
                DIAS_A_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                EXTRA_DIA = 0
                If DIAS_A_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then EXTRA_DIA = 1

                AntiguedadTrab = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntiguedadTrab & "'")
                If rows.Length > 0 Then
                    DiasVacas = rows(0)("dias_vacaciones")

                    ' Example: 12 vacation days, 16 days including the extra one, and a salary of
                    ' 300 give 12/365 × 16 × 300 ≈ 157.81.
                    PROAG_x_DIA = (DiasVacas / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + EXTRA_DIA) * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("PVAC").Total = PROAG_x_DIA

            End With


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Provides the vacation premium as the vacation provision times porcentaje_prima. Unlike PVAC,
    ''' no extra day is added.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim rows() As DataRow
            Dim DiasVacas As Integer
            Dim PROAG_x_DIA As Double

            With mCONCEPTOS

                Dim AntiguedadTrab As Integer

                AntiguedadTrab = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntiguedadTrab & "'")
                If rows.Length > 0 Then
                    DiasVacas = rows(0)("dias_vacaciones")
                    Dim PorcPrima As Double
                    PorcPrima = rows(0)("porcentaje_prima")

                    ' Example: 12 vacation days, 15 days worked, a salary of 300 and a 25% premium
                    ' give 12/365 × 15 × 300 × 0.25 ≈ 36.99.
                    PROAG_x_DIA = (DiasVacas / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorcPrima / 100)
                End If
                mCONCEPTOS("PROPV").Total = PROAG_x_DIA

            End With

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Provides the SAR contribution as 2% of the integrated salary over the days paid. It uses the
    ''' same extra-day rule and DAUS subtraction as the INFONAVIT provision.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim AportPat As Double
                Dim DIAS_AUS As Integer

                Dim DIAS_A_MES As Integer
                Dim EXTRA_DIA As Integer
                DIAS_A_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                EXTRA_DIA = 0
                If DIAS_A_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then EXTRA_DIA = 1

                DIAS_AUS = mCONCEPTOS("DAUS").Total
                ' Example: salary 400, 15 days, no extra day, DAUS 1 give 400 × 14 × 0.02 = 112.
                AportPat = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + EXTRA_DIA - DIAS_AUS) * 0.02
                mCONCEPTOS("SAR").Total = AportPat

            End With

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets a fixed 210 only for active SAB workers of company 003, branch 003's branch 043 match
    ''' included. For any other worker AYDE is not reset, so it keeps whatever total it already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                With mTRABAJADOR

                    If .Activo = True Then
                        If .TipoTrabajador.Trim() = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                mCONCEPTOS("AYDE").Total = 210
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
    ''' Rebuilds PERC and NOGR from zero on each call by scanning every concept. Perception concepts
    ''' marked Totaliza add to PERC, and those of class AJUSTE add to NOGR, so one concept can count
    ''' in both. It must run after all perception concepts are computed.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            Dim mConcepto As CLS_CONCEPTO
            With mCONCEPTOS
                For Each mConcepto In mCONCEPTOS

                    If mConcepto.TipoConcepto.Trim() = "P" And mConcepto.Totaliza = True Then .Item("PERC").Total = .Item("PERC").Total + mConcepto.Total
                    If mConcepto.TipoConcepto.Trim() = "P" And mConcepto.ClaseCon.Trim = "AJUSTE" Then .Item("NOGR").Total = .Item("NOGR").Total + mConcepto.Total

                Next
            End With

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' DEDU is reset first, so calling this twice does not double the total. It adds every
            ' D-type concept marked Totaliza and must follow all deduction concepts.
            mCONCEPTOS.Item("DEDU").Total = 0
            Dim mConcepto As CLS_CONCEPTO
            With mCONCEPTOS
                For Each mConcepto In mCONCEPTOS

                    If mConcepto.TipoConcepto.Trim() = "D" And mConcepto.Totaliza = True Then .Item("DEDU").Total = .Item("DEDU").Total + mConcepto.Total

                Next
            End With

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits net pay (PERC minus DEDU) by payment type. The trimmed, upper-cased TipoPago picks
    ''' TARJ, CHEQ or TOTA. Any other value leaves all three at 0, and a negative net is written as
    ''' is.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim gNET As Double
            With mCONCEPTOS
                gNET = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = gNET
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = gNET
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = gNET
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mConsecutivo As Integer

            Dim gNET As Double
            With mCONCEPTOS
                gNET = .Item("PERC").Total - .Item("DEDU").Total

                ' The overdraft step runs only when there are deductions. When DEDU is 0, SGIRO is
                ' left unchanged.
                If .Item("DEDU").Total <> 0 Then

                    ' CreaSobreGiro receives the signed net, positive or negative, together with
                    ' the worker key, the current sequence and the period key.
                    mConsecutivo = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, gNET, mPERIODO.Clave.Trim())
                    'EXCEDENTE POR PRESTACION
                    If gNET < 0 Then
                        Dim gExedente As Double
                        ' The shortfall is stored as a positive amount: PERC 1000 and DEDU 1200
                        ' give a net of -200, so SGIRO becomes 200.
                        gExedente = gNET * -1
                        .Item("SGIRO").Total = gExedente
                    Else
                        .Item("SGIRO").Total = 0
                    End If

                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The net written here is still the signed value, so in that example a card payer
                ' gets TARJ = -200.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = gNET
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = gNET
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = gNET
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function


End Class
