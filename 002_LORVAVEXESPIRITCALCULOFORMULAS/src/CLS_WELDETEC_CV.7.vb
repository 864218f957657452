' Computes payroll concepts for one worker and one period. Each function reads the worker, the
' period and the concept collection, and writes its result into that collection's Total field (and
' sometimes Cap1) rather than returning it. DVIG is set from worked days, and DAUS and DINCAP may
' then subtract from it; their totals, with DVAC and DPEND, feed the provision functions. PERC and
' DEDU sum concepts by type, and the CHEQ functions take their net from those sums, so they
' reflect the other concepts only when run after them. Each function catches any exception, shows
' it in a message box and returns, leaving totals as they stood at the failure.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts rows in the shared gdtFALTAS table with tipo 'O' for this worker within a date
    ''' window, unless DIASO was captured by hand, in which case the captured Cap1 is copied to
    ''' Total. The function returns no value; callers read DIASO.Total and DIASO.Cap1.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCALCULO As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        mCALCULO = 0
                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            Dim mWHERE As String
                            Dim mROWS() As DataRow
                            Dim mFECHAMINIMA As Date
                            Dim mFECHAMAXIMA As Date
                            ' Inside the nested With blocks, the innermost target is mPERIODO, so
                            ' these dotted dates are the period's dates. Parameter "A" selects the
                            ' cut-off dates; any other value selects the period's own start and
                            ' end.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHAMINIMA = .FechaCorteInicial
                                mFECHAMAXIMA = .FechaCorteFinal
                            Else
                                mFECHAMINIMA = .FechaInicial
                                mFECHAMAXIMA = .FechaFinal
                            End If
                            ' When the worker's last movement falls inside the window, the window
                            ' starts there instead. For example, a window of 01/03–15/03 with a
                            ' last movement on 10/03 becomes 10/03–15/03, so earlier rows are not
                            ' counted.
                            If mTRABAJADOR.FechaUltimoMov >= mFECHAMINIMA And mTRABAJADOR.FechaUltimoMov <= mFECHAMAXIMA Then
                                mFECHAMINIMA = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Dates are written as dd/MM/yyyy text inside the filter, and the
                            ' worker key is trimmed before being quoted into it.
                            mWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHAMINIMA, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAMAXIMA, "dd/MM/yyyy") & "') and (tipo ='O')"
                            mROWS = gdtFALTAS.Select(mWHERE)
                            ' The count of matching rows is the day count; it is stored in both
                            ' Cap1 and Total, so later readers of either field see the same value.
                            mCALCULO = mROWS.Length
                            mCONCEPTOS.Item("DIASO").Cap1 = mCALCULO
                            mCONCEPTOS.Item("DIASO").Total = mCALCULO
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's worked days into DVIG.Total unless DVIG was captured, in which case Cap1
    ''' is used. This sets the base that DAUS and DINCAP later reduce, so it has to run before them
    ''' or their subtractions are overwritten.
    ''' </summary>
    Public Overridable Function c_DVIG_DiasTrabajadosContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCALCULO As Double
        Dim oDVIG As CLS_CONCEPTO
        Dim mDIASFALTAS As Double
        Try
            With mCONCEPTOS
                oDVIG = .Item("DVIG")
                With oDVIG
                    If oDVIG.Capturado = True Then
                        oDVIG.Total = oDVIG.Cap1
                    Else
                        ' The value is taken straight from DiasTrabajados, with no absence lookup
                        ' of its own.
                        mDIASFALTAS = mTRABAJADOR.DiasTrabajados
                        mCALCULO = mDIASFALTAS
                        oDVIG.Total = mCALCULO
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajadosContingencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds DAUS.Total from three sources over the period's cut-off dates: two helper counts and
    ''' the number of tipo 'O' rows for the worker in gdtFALTAS. It also reduces DVIG, so DVIG must
    ''' already hold its value from the worked-days function.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mRIESGOS As Double = 0
        Dim mENFERMEDADES As Double = 0
        Dim mDIASAUSENTISMO As Integer = 0
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Both helper counts are Doubles. Only mRIESGOS decides whether the extra
                        ' fraction below is applied.
                        mRIESGOS = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                        mENFERMEDADES = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                        Dim mWHERE2 As String = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
                        Dim mROWS2() As DataRow = gdtFALTAS.Select(mWHERE2)
                        mDIASAUSENTISMO = mROWS2.Length
                        If mRIESGOS >= 1 Then
                            ' Example: 6 from the first helper gives 6 × 0.1666 = 0.9996. That
                            ' amount is taken off DVIG and added into DAUS, so with 2 from the
                            ' second helper and 1 row, DAUS = 2 + 6 + 0.9996 + 1 = 9.9996.
                            Dim mDIASSABADOS As Double = (mRIESGOS * 0.1666)
                            mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Total - mDIASSABADOS
                            mCONCEPTOS.Item("DAUS").Total = mENFERMEDADES + mRIESGOS + mDIASSABADOS + mDIASAUSENTISMO
                        Else
                            ' Below 1 from the first helper, DVIG is left untouched and DAUS is
                            ' just the plain sum of the three counts.
                            mCONCEPTOS.Item("DAUS").Total = mENFERMEDADES + mRIESGOS + mDIASAUSENTISMO
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC.Total, with no captured-value override.
    ''' </summary>
    Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap1 or a captured flag makes Cap1 the incapacity days and also subtracts them
    ''' from DVIG. Otherwise the worker's DiasIncapacidad is used and DVIG is not changed. Running
    ''' this twice in the first case subtracts Cap1 from DVIG twice.
    ''' </summary>
    Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total = .Item("DVIG").Total - .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums several contribution parts into PIMSP.Total. Each part is a daily base × payable days ×
    ''' a percentage rate taken from the latest dbPORCIMSS row. Invalidity and old-age parts are
    ''' also stored separately in PROIV and PROCV. It reads the DAUS, DINCAP, DVIG, DVAC and DPEND
    ''' totals, so those must be computed first.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' The daily base is UMA_Diario when PIMSP is flagged "SI", otherwise
                    ' SalarioMinimoDf. The two limits are 25 and 3 times that base; with a base of
                    ' 100 they are 2500 and 300.
                    Dim mSAL_MIN_DF As Double = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mLIMITE_SBC As Double = mSAL_MIN_DF * 25
                    Dim mLIMITE_MED_PRES As Double = mSAL_MIN_DF * 3
                    Dim mWHERE As String
                    Dim mROWS() As DataRow
                    Dim mROW As DataRow
                    Dim mCUOTA_FIJA As Double
                    Dim mPROV_PRES_ESP As Double
                    Dim mPROV_PRESTD_EM_INV As Double
                    Dim mPROV_ENFE_MAT As Double
                    Dim mPROV_INV_VID As Double
                    Dim mPROV_GUARD As Double
                    Dim mPROV_IVSTP As Double
                    Dim mPROV_RET As Double
                    Dim mPROV_CES_VEJ As Double
                    Dim mPROV_FJO_SAL_TRA As Double

                    ' Picks the rate row with the latest FECHA not after the period's start; with
                    ' no such row every rate stays 0 and every part of the provision comes out 0.
                    mWHERE = "FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"
                    mROWS = dbPORCIMSS.Select(mWHERE, "FECHA DESC")
                    If mROWS.Length > 0 Then
                        mROW = mROWS(0)
                        mCUOTA_FIJA = mROW("cfp")
                        mPROV_PRES_ESP = mROW("cpp")
                        mPROV_PRESTD_EM_INV = mROW("pdp")
                        mPROV_ENFE_MAT = mROW("crpp")
                        mPROV_INV_VID = mROW("ivp")
                        mPROV_GUARD = mROW("guard")
                        mPROV_IVSTP = mROW("ivst")
                        ' Only retiro, cvp and APINF fall back to 0 on DBNull. A DBNull in any
                        ' other rate column raises a cast error, which the Catch reports, and
                        ' PIMSP keeps its previous total.
                        mPROV_RET = IIf(IsDBNull(mROW("retiro")) = False, mROW("retiro"), 0)
                        mPROV_CES_VEJ = IIf(IsDBNull(mROW("cvp")) = False, mROW("cvp"), 0)
                        mPROV_FJO_SAL_TRA = IIf(IsDBNull(mROW("APINF")) = False, mROW("APINF"), 0)


                    End If
                    ' Assigning the Double totals to Integer rounds to the nearest whole number,
                    ' with halves going to even. So a DAUS of 9.9996 becomes 10 days here.
                    Dim mDIASAUSE As Integer = .Item("DAUS").Total
                    Dim mDIASINC As Integer = .Item("DINCAP").Total

                    'PROVISION DE RIESGO DE TRABAJO
                    Dim mFACTOR_RIESGO_TRAB As Double
                    ' Uses the first row for this worker in the shared employer-registration
                    ' table. With no row, the risk factor is 0 and that part adds nothing.
                    mWHERE = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
                    mROWS = gdtREgPATRONALES.Select(mWHERE)
                    If mROWS.Length > 0 Then
                        mROW = mROWS(0)
                        mFACTOR_RIESGO_TRAB = mROW("RIESGO_TRABAJO")
                    Else
                        mFACTOR_RIESGO_TRAB = 0
                    End If
                    Dim mCUOTA_FIJA_X_DIAS As Double
                    ' The fixed quota is based on the daily base, not the worker's wage, and only
                    ' incapacity days are removed. Example: base 100, 15-day period, 1 incapacity
                    ' day, rate 20 gives 100 × 14 × 0.20 = 280.
                    mCUOTA_FIJA_X_DIAS = mSAL_MIN_DF * (mPERIODO.Dias - mDIASINC) * (mCUOTA_FIJA / 100)

                    Dim mPROV_PRES_ESP_X_DIAS As Double
                    ' Only the wage above three times the base is charged. Example: integrated
                    ' wage 400, limit 300, 14 days, rate 0.4 gives (400 − 300) × 14 × 0.004 = 5.6.
                    ' At or below the limit this part is 0.
                    If mTRABAJADOR.SueldoIntegrado > mLIMITE_MED_PRES Then
                        mPROV_PRES_ESP_X_DIAS = (mTRABAJADOR.SueldoIntegrado - mLIMITE_MED_PRES) * (mPERIODO.Dias - mDIASINC) * (mPROV_PRES_ESP / 100)
                    Else
                        mPROV_PRES_ESP_X_DIAS = 0
                    End If

                    Dim mPROV_PRESTD_EM_INV_X_DIAS As Double
                    mPROV_PRESTD_EM_INV_X_DIAS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDIASINC) * (mPROV_PRESTD_EM_INV / 100)

                    Dim mPROV_ENFE_MAT_X_DIAS As Double
                    mPROV_ENFE_MAT_X_DIAS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDIASINC) * (mPROV_ENFE_MAT / 100)

                    Dim mPROV_RIES_TRAB_X_DIAS As Double
                    ' From here on, parts also remove absence days. With 15 days, 1 incapacity day
                    ' and 10 absence days, 4 days are charged.
                    mPROV_RIES_TRAB_X_DIAS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDIASINC + mDIASAUSE)) * (mFACTOR_RIESGO_TRAB / 100)

                    Dim mPROV_INV_VID_X_DIAS As Double
                    ' At or above 25 times the base, the charged wage switches to the base
                    ' multiplied by the ivst rate column instead of the worker's integrated wage.
                    ' The same switch is used for the old-age part below.
                    If mTRABAJADOR.SueldoIntegrado >= mLIMITE_SBC Then
                        mPROV_INV_VID_X_DIAS = mSAL_MIN_DF * mPROV_IVSTP * (mPERIODO.Dias - (mDIASINC + mDIASAUSE)) * (mPROV_INV_VID / 100)
                    Else
                        mPROV_INV_VID_X_DIAS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDIASINC + mDIASAUSE)) * (mPROV_INV_VID / 100)
                    End If

                    Dim mPROV_GUARD_X_DIAS As Double
                    mPROV_GUARD_X_DIAS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDIASINC + mDIASAUSE)) * (mPROV_GUARD / 100)

                    Dim mPROV_CES_VEJ_X_DIAS As Double
                    Dim mPROV_FJO_SAL_TRA_X_DIAS As Double
                    If mTRABAJADOR.SueldoIntegrado >= mLIMITE_SBC Then
                        mPROV_CES_VEJ_X_DIAS = mSAL_MIN_DF * mPROV_IVSTP * (mPERIODO.Dias - (mDIASINC + mDIASAUSE)) * (mPROV_CES_VEJ / 100)
                        ' This part uses the DVIG + DVAC + DPEND totals as its day count instead
                        ' of period days minus incapacity and absence.
                        mPROV_FJO_SAL_TRA_X_DIAS = mSAL_MIN_DF * mPROV_IVSTP * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (mPROV_FJO_SAL_TRA / 100)
                    Else
                        mPROV_CES_VEJ_X_DIAS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDIASINC + mDIASAUSE)) * (mPROV_CES_VEJ / 100)
                        mPROV_FJO_SAL_TRA_X_DIAS = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (mPROV_FJO_SAL_TRA / 100)
                    End If

                    ' PROIV and PROCV receive the same amounts that are also included in the PIMSP
                    ' sum.
                    .Item("PROIV").Total = mPROV_INV_VID_X_DIAS
                    .Item("PROCV").Total = mPROV_CES_VEJ_X_DIAS

                    .Item("PIMSP").Total = mCUOTA_FIJA_X_DIAS + mPROV_PRES_ESP_X_DIAS + mPROV_PRESTD_EM_INV_X_DIAS + mPROV_ENFE_MAT_X_DIAS + mPROV_RIES_TRAB_X_DIAS + mPROV_INV_VID_X_DIAS + mPROV_GUARD_X_DIAS + mPROV_CES_VEJ_X_DIAS

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Charges 5% of the integrated wage for the period days minus absence days. Example: 400 × (15
    ''' − 10) × 0.05 = 100. DAUS is rounded to Integer first, as in the PIMSP function.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIASAUSENTISMO As Integer = .Item("DAUS").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDIASAUSENTISMO) * 0.05

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the yearly bonus days for the worker's type and seniority over DVIG + DVAC + DPEND
    ''' days at the daily wage. When no row matches the worker type and seniority, PROAG is set to
    ''' 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mPROVISION As Double = 0
        Try
            With mCONCEPTOS
                ' Whole years served up to the period close, plus 1, so hiring in the last month
                ' of one year and closing in the first month of the next gives 0 + 1 = 1.
                Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Seniority is compared against the antiguedad column as quoted text, and the
                ' worker type is trimmed before the match. The first matching row is used.
                Dim mROWS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedad & "'")
                Dim mROW As DataRow
                Dim mDias_aguinaldo As Integer
                Dim mDias_aguinaldo_fraccion As Double

                If mROWS.Length > 0 Then
                    mROW = mROWS(0)

                    mDias_aguinaldo = mROW("dias_aguinaldo")
                    mDias_aguinaldo_fraccion = (mDias_aguinaldo / 365)

                    ' Example: 15 bonus days, 15 counted days and a daily wage of 300 give 15 /
                    ' 365 × 15 × 300 ≈ 184.93.
                    mPROVISION = mDias_aguinaldo_fraccion * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

                End If
                .Item("PROAG").Total = mPROVISION
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same prorating as PROAG, but the day count also adds the worker's tipo 'O' rows from
    ''' gdtFALTAS. Those rows are counted over the period's own start and end dates, not the cut-off
    ''' dates used for DAUS.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mWHERE As String
        Dim mCONTADORFALTAS As Integer = 0
        Dim mPROVISION As Double = 0
        Try
            With mCONCEPTOS
                mWHERE = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O')"
                Dim mROWS() As DataRow = gdtFALTAS.Select(mWHERE)
                mCONTADORFALTAS = mROWS.Length

                Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedad & "'")
                Dim mROW As DataRow
                Dim mDias_aguinaldo As Integer
                Dim mDias_aguinaldo_fraccion As Double
                If mROWS.Length > 0 Then

                    mROW = mROWS(0)

                    mDias_aguinaldo = mROW("dias_aguinaldo")
                    mDias_aguinaldo_fraccion = (mDias_aguinaldo / 365)

                    ' Example: 15 bonus days, 15 counted days, 2 matching rows and a wage of 300
                    ' give 15 / 365 × 17 × 300 ≈ 209.59.
                    mPROVISION = mDias_aguinaldo_fraccion * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + mCONTADORFALTAS) * mTRABAJADOR.SueldoDiario

                End If
                .Item("AGUI").Total = mPROVISION
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates the yearly vacation days from the same seniority table over DVIG + DVAC + DPEND
    ''' days at the daily wage. With no matching row, PVAC is 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mPROVISION As Double = 0
        Try
            With mCONCEPTOS
                Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mROWS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedad & "'")
                Dim mROW As DataRow
                Dim mDias_vacaciones As Integer
                Dim mDias_vacaciones_fraccion As Double

                If mROWS.Length > 0 Then
                    mROW = mROWS(0)

                    mDias_vacaciones = mROW("dias_vacaciones")
                    mDias_vacaciones_fraccion = (mDias_vacaciones / 365)

                    mPROVISION = mDias_vacaciones_fraccion * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = mPROVISION
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as the vacation provision, then scaled by the row's porcentaje_prima. With no matching
    ''' row, PROPV is 0.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mPROVISION As Double = 0
        Try
            With mCONCEPTOS
                Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mROWS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedad & "'")
                Dim mROW As DataRow
                Dim mDias_vacaciones As Integer
                Dim mDias_vacaciones_fraccion As Double
                Dim mPorcentaje_prima_vacac As Double
                If mROWS.Length > 0 Then
                    mROW = mROWS(0)

                    mDias_vacaciones = mROW("dias_vacaciones")
                    mDias_vacaciones_fraccion = (mDias_vacaciones / 365)
                    mPorcentaje_prima_vacac = mROW("porcentaje_prima")

                    ' Example: 12 vacation days, 15 counted days, wage 300 and 25% give 12 / 365 ×
                    ' 15 × 300 × 0.25 ≈ 36.99.
                    mPROVISION = mDias_vacaciones_fraccion * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorcentaje_prima_vacac / 100)

                End If
                .Item("PROPV").Total = mPROVISION
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Charges 2% of the integrated wage for period days minus rounded absence days. Example: 400 ×
    ''' (15 − 10) × 0.02 = 40.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mDIASAUSENTISMO As Integer = .Item("DAUS").Total
                Dim mCALCULO As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDIASAUSENTISMO) * 0.02
                .Item("SAR").Total = mCALCULO
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PERC and NOGR from scratch over every concept, so they must run after all earnings
    ''' concepts are final. Both are reset to 0 first so that repeated runs do not pile on earlier
    ''' sums.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                .Item("PERC").Total = 0
                .Item("NOGR").Total = 0
                For Each oCONCEPTO In mCONCEPTOS
                    With oCONCEPTO
                        If .TipoConcepto.Trim = "P" And .Totaliza = True Then
                            mCONCEPTOS.Item("PERC").Total = mCONCEPTOS.Item("PERC").Total + .Total
                        End If
                        ' This test ignores Totaliza, so an AJUSTE earning counts in NOGR and, if
                        ' it is also totalized, in PERC too.
                        If .TipoConcepto.Trim = "P" And .ClaseCon.Trim = "AJUSTE" Then
                            mCONCEPTOS.Item("NOGR").Total = mCONCEPTOS.Item("NOGR").Total + .Total
                        End If
                    End With
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured RPGR1 is set, from Cap1. Otherwise its Total keeps whatever value it already
    ''' had.
    ''' </summary>
    Function c_RPGR1_RestaPGR1_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("RPGR1").Capturado = True Then
                    .Item("RPGR1").Total = .Item("RPGR1").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_RPGR1_RestaPGR1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the Total of every concept of type "D" that is flagged to totalize. It starts from 0 so
    ''' that reruns do not accumulate.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                .Item("DEDU").Total = 0

                For Each oCONCEPTO In mCONCEPTOS
                    With oCONCEPTO
                        If .TipoConcepto.Trim = "D" And .Totaliza = True Then
                            mCONCEPTOS.Item("DEDU").Total = mCONCEPTOS.Item("DEDU").Total + .Total
                        End If

                    End With
                Next

            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured CHEQ takes its amount from the first nonzero of Cap1, Cap2 and Cap3, or 0 when
    ''' all three are zero. Otherwise, for card or cheque payment only, the net PERC − DEDU is
    ''' written to CHEQ, or to TOTA in a PTU period when the lookup flags the worker. Other payment
    ''' types leave CHEQ unchanged.
    ''' </summary>
    Public Overridable Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dt1 As DataTable = New DataTable()
        Dim vSQL As String
        Dim MyConn80 As SqlConnection
        Dim dtAdapter1 As SqlDataAdapter
        Dim Cmd5 As SqlCommand
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'CONSULTA NOMINA ELECTRONICA PARA NO GENERAR LA DISPERSION
                    If .Item("CHEQ").Capturado = True Then
                        If .Item("CHEQ").Cap1 <> 0 Then
                            .Item("CHEQ").Total = .Item("CHEQ").Cap1
                        Else
                            If .Item("CHEQ").Cap2 <> 0 Then
                                .Item("CHEQ").Total = .Item("CHEQ").Cap2
                            Else
                                If .Item("CHEQ").Cap3 <> 0 Then
                                    .Item("CHEQ").Total = .Item("CHEQ").Cap3
                                Else
                                    If .Item("CHEQ").Cap1 = 0 Then
                                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' The payment type is trimmed and upper-cased, so "tarjeta " matches as
                        ' well.
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            If mPERIODO.IsPtu = True Then
                                ' The worker key is passed as a parameter, not joined into the SQL
                                ' text.
                                vSQL = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @cve107) and (T.cve343 = 'NO')"

                                MyConn80 = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                                MyConn80.Open()
                                Cmd5 = New SqlClient.SqlCommand
                                Cmd5.Connection = MyConn80
                                Cmd5.CommandTimeout = 180
                                Cmd5.CommandType = CommandType.Text
                                Cmd5.CommandText = vSQL
                                Cmd5.Parameters.AddWithValue("@cve107", mTRABAJADOR.Clave.Trim())
                                dtAdapter1 = New SqlClient.SqlDataAdapter(Cmd5)

                                dtAdapter1.Fill(dt1)

                                ' Exactly one row means the worker is flagged "NO" in dbENC77. In
                                ' that case the net goes to TOTA and CHEQ is not set. Zero or
                                ' several rows put the net in CHEQ. Example: PERC 5000 and DEDU
                                ' 1200 give 3800.
                                If dt1.Rows.Count = 1 Then
                                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                                Else
                                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                                End If

                                MyConn80.Close()
                                Cmd5.Dispose()
                                dt1.Dispose()
                                dtAdapter1.Dispose()
                                MyConn80.Dispose()

                            Else
                                .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total

                            End If
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        Finally
            ' The command, adapter and connection are only created on the PTU path. The Nothing
            ' checks cover the other paths, and disposing the connection here also closes it if
            ' the query failed before Close.
            If Cmd5 IsNot Nothing Then Cmd5.Dispose()
            If dtAdapter1 IsNot Nothing Then dtAdapter1.Dispose()
            If MyConn80 IsNot Nothing Then MyConn80.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque payment, CHEQ1 is PERC minus the totals of concepts 51, 59, 65 and REDO.
    ''' Example: 5000 − (300 + 200 + 100 + 50) = 4350. For other payment types, CHEQ1 keeps its
    ''' previous total.
    ''' </summary>
    Public Overridable Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function


End Class
