' Computes one worker's day counts, payroll deductions and employer provisions for a period, and
' then totals the perceptions. Every method reads and writes entries in the shared concept
' collection, keyed by short codes, so the calling order matters. The day counts (DAUS, DINCAP,
' DDESC, DPE) and the seventh-day step, which can rewrite DAUS, must run before the IMSS,
' INFONAVIT and SAR provisions that read DAUS. The aguinaldo, vacation and prima provisions read
' DNOM, DPEND and SEPD, and c_PERC_PERCEPCIONES_ sums whatever Totals exist when it runs. Each
' method catches its own exceptions and shows them in a message box, so a failure partway leaves
' the concepts it already wrote as they are.
Option Strict Off
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.TRABAJADOR

Partial Public Class CLS_VALRERO
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
#Region "ZONA de CALCULOS PROVISIONES"
    ''' <summary>
    ''' Resets SEPD.Cap1 and SEPD.Total to 0 and assigns them nothing else. When vigencia pay is off
    ''' and DAUS is under 7, it turns each nonzero day count into a negative amount in its matching
    ''' 02x concept. The per-concept amounts use mTRABAJADOR.SueldoDiario, not the local
    ''' SueldoDiario set from DNOM or DVIG divided by 6.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIASM As Integer = 0
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim cFactor As Double
            Dim SueldoDiario
            Dim pFactor As Double
            Const DivisorPeriodoNR As Double = 6
            ' Worked example: DIASF = 3 gives 3 × 1.16 = 3.48, which TruncaDecimalesDos is called
            ' with 2 on; with SueldoDiario 200, 02A.Total = 3.48 × 200 × -1 = -696.
            cFactor = 1.16
            mCON("SEPD").Total = 0

            If gPARAMS02.PagoVigencia = "NO" Then
                SueldoDiario = mCON("DNOM").Total / DivisorPeriodoNR
            Else
                SueldoDiario = mCON("DVIG").Total / DivisorPeriodoNR
            End If


            mCON("SEPD").Cap1 = 0
            mCON("SEPD").Total = 0

            ' And evaluates both operands. When this test fails, none of the 02x concepts or DAUS
            ' are touched, so they keep whatever values they held before the call.
            If gPARAMS02.PagoVigencia = "NO" And mCON("DAUS").Total < 7 Then
                If mCON("DIASF").Total >= 1 Then
                    pFactor = mCON("DIASF").Total * cFactor
                    pFactor = CLS_TRABAJADORc.TruncaDecimalesDos(pFactor, 2)
                    ' Cap1 records the raw day count, while Total and Gravado carry the factored
                    ' amount and Exento is forced to 0. The blocks below follow the same pattern
                    ' for their own day code and 02x concept.
                    mCON("02A").Cap1 = mCON("DIASF").Total
                    mCON("02A").Total = pFactor * mTRABAJADOR.SueldoDiario * -1
                    mCON("02A").Exento = 0
                    mCON("02A").Gravado = (pFactor * mTRABAJADOR.SueldoDiario * -1)
                End If
                If mCON("DIASJ").Total >= 1 Then
                    pFactor = mCON("DIASJ").Total * cFactor
                    pFactor = CLS_TRABAJADORc.TruncaDecimalesDos(pFactor, 2)
                    mCON("02L").Cap1 = mCON("DIASJ").Total
                    mCON("02L").Total = pFactor * mTRABAJADOR.SueldoDiario * -1
                    mCON("02L").Exento = 0
                    mCON("02L").Gravado = (pFactor * mTRABAJADOR.SueldoDiario * -1)
                End If
                If mCON("DIASM").Total >= 1 Then
                    pFactor = mCON("DIASM").Total * cFactor
                    pFactor = CLS_TRABAJADORc.TruncaDecimalesDos(pFactor, 2)
                    mCON("02C").Cap1 = mCON("DIASM").Total
                    mCON("02C").Total = pFactor * mTRABAJADOR.SueldoDiario * -1
                    mCON("02C").Exento = 0
                    mCON("02C").Gravado = (pFactor * mTRABAJADOR.SueldoDiario * -1)
                End If

                If mCON("DIAST").Total >= 1 Then
                    pFactor = mCON("DIAST").Total * cFactor
                    pFactor = CLS_TRABAJADORc.TruncaDecimalesDos(pFactor, 2)
                    mCON("02D").Cap1 = mCON("DIAST").Total
                    mCON("02D").Total = pFactor * mTRABAJADOR.SueldoDiario * -1
                    mCON("02D").Exento = 0
                    mCON("02D").Gravado = (pFactor * mTRABAJADOR.SueldoDiario * -1)
                End If

                ' DIASO is the only count used without cFactor or truncation: 2 days at
                ' SueldoDiario 200 gives 02E.Total = -400.
                If mCON("DIASO").Total >= 1 Then
                    pFactor = mCON("DIASO").Total
                    mCON("02E").Cap1 = mCON("DIASO").Total
                    mCON("02E").Total = pFactor * mTRABAJADOR.SueldoDiario * -1
                    mCON("02E").Exento = 0
                    mCON("02E").Gravado = (pFactor * mTRABAJADOR.SueldoDiario * -1)
                End If

                If mCON("DIASP").Total >= 1 Then
                    pFactor = mCON("DIASP").Total * cFactor
                    pFactor = CLS_TRABAJADORc.TruncaDecimalesDos(pFactor, 2)
                    mCON("02F").Cap1 = mCON("DIASP").Total
                    mCON("02F").Total = pFactor * mTRABAJADOR.SueldoDiario * -1
                    mCON("02F").Exento = 0
                    mCON("02F").Gravado = (pFactor * mTRABAJADOR.SueldoDiario * -1)
                End If

                If mCON("DIASR").Total >= 1 Then
                    pFactor = mCON("DIASR").Total * cFactor
                    pFactor = CLS_TRABAJADORc.TruncaDecimalesDos(pFactor, 2)
                    mCON("02G").Cap1 = mCON("DIASR").Total
                    mCON("02G").Total = pFactor * mTRABAJADOR.SueldoDiario * -1
                    mCON("02G").Exento = 0
                    mCON("02G").Gravado = (pFactor * mTRABAJADOR.SueldoDiario * -1)
                End If

                If mCON("DIASS").Total >= 1 Then
                    pFactor = mCON("DIASS").Total * cFactor
                    pFactor = CLS_TRABAJADORc.TruncaDecimalesDos(pFactor, 2)
                    mCON("02H").Cap1 = mCON("DIASS").Total
                    mCON("02H").Total = pFactor * mTRABAJADOR.SueldoDiario * -1
                    mCON("02H").Exento = 0
                    mCON("02H").Gravado = (pFactor * mTRABAJADOR.SueldoDiario * -1)
                End If

                If mCON("DIASC").Total >= 1 Then
                    pFactor = mCON("DIASC").Total * cFactor
                    pFactor = CLS_TRABAJADORc.TruncaDecimalesDos(pFactor, 2)
                    mCON("02I").Cap1 = mCON("DIASC").Total
                    mCON("02I").Total = pFactor * mTRABAJADOR.SueldoDiario
                    mCON("02I").Exento = 0
                    mCON("02I").Gravado = (pFactor * mTRABAJADOR.SueldoDiario * -1)
                End If

                If mCON("DIASX").Total >= 1 Then
                    pFactor = mCON("DIASX").Total * cFactor
                    pFactor = CLS_TRABAJADORc.TruncaDecimalesDos(pFactor, 2)
                    mCON("02J").Cap1 = mCON("DIASX").Total
                    mCON("02J").Total = pFactor * mTRABAJADOR.SueldoDiario
                    mCON("02J").Exento = 0
                    mCON("02J").Gravado = pFactor * mTRABAJADOR.SueldoDiario * -1
                End If
                ' This repeats the outer test, and DAUS has not changed since then, so within this
                ' block it always holds. DAUS is replaced by the sum of nine day counts, with
                ' DIASC and DIASX not included; for example, DIASF 2 plus DINCAP 1 gives 3. The
                ' provisions below read this new DAUS only if this method has already run.
                If gPARAMS02.PagoVigencia = "NO" And mCON("DAUS").Total < 7 Then
                    mCON("DAUS").Total = mCON("DIASF").Total + mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total + mCON("DIASJ").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value takes priority over the worker's DiasAusentismo when Cap1 is nonzero or
    ''' Capturado is set. With Capturado True and Cap1 0, the result is 0 and there is no fallback.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CON("DAUS").Cap1 <> 0 Or CON("DAUS").Capturado = True Then
                CON("DAUS").Total = CON("DAUS").Cap1
            Else
                CON("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's absence rows of type PE dated inside the period, with both ends
    ''' included, so each matching row adds one day to DPE. It shows the period bounds in a message
    ''' box before the count and again with the result.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO

            MessageBox.Show("FechaInicial : " & PER.FechaInicial & "   " & "FechaFinal : " & PER.FechaFinal)

            Dim dt As DataTable
            Dim rows() As DataRow
            Dim strFiltro As String
            Dim total As Integer


            dt = TRABAJADOR.GetAusentismos

            ' When GetAusentismos returns Nothing, total keeps its default of 0, and DPE.Total is
            ' still written as 0.
            If Not dt Is Nothing Then
                ' Dates go inside # delimiters, which is the DataTable expression syntax for date
                ' literals, with the month first.
                strFiltro = "(fecha_ausentismo>=#" & Format(PER.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PER.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                rows = dt.Select(strFiltro)
                total = rows.Length
            End If

            MessageBox.Show("FechaInicial : " & PER.FechaInicial & "   " & "FechaFinal : " & PER.FechaFinal & "  total: " & total)
            CON("DPE").Total = total

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's DiasDescanso directly, with no captured-value override, unlike DAUS and
    ''' DINCAP.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            CON("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Uses the same capture rule as DAUS: a nonzero Cap1 or the Capturado flag wins over
            ' the worker's DiasIncapacidad.
            If CON("DINCAP").Cap1 <> 0 Or CON("DINCAP").Capturado = True Then
                CON("DINCAP").Total = CON("DINCAP").Cap1
            Else
                CON("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer IMSS quotas from dated percentage rates and the integrated salary. It
    ''' writes PROIV and PROCV for later provisions, and PIMSP as the sum of eight parts. Two day
    ''' bases are used: DiasPagar minus DIASI1, and DiasPagar minus both DIASI and DIASI1.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PER As CLS_PERIODO = mPERIODO
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DIASI As Integer
            Dim DIASI1 As Integer


            Dim CUOTAS As Double
            Dim TOTIMSS As Double
            Dim DiasPagar As Double

            Dim POR_CFP As Double
            Dim POR_CPP As Double
            Dim POR_PDP As Double
            Dim POR_CVP As Double
            Dim POR_CRPP As Double
            Dim POR_IVP As Double
            Dim POR_GUARDERIA As Double

            Dim FIX_CFP As Double
            Dim ES_PAT As Double
            Dim VAR_PAT As Double
            Dim GPO_PAT As Double
            Dim RET_PAT As Double

            Dim TOT_PREST_FIJAS_EMPRESA As Double
            Dim TOT_PREST_EN_DINERO As Double
            Dim GUARDERIA2 As Double
            Dim RIESGO2 As Double
            Dim POR_RIESGO_EMP As Double
            Dim SUELDO_MAXIMO_IV As Double
            Dim POR_AP_INF As Double
            Dim SUELDO_MINIMOUMA As Double


            Dim tUMA_3 As Double
            Dim tUMA_25 As Double

            SUELDO_MINIMOUMA = gPARAMS02.UMA_Diario
            ' These are thresholds at 25 and 3 times the daily UMA from gPARAMS02. With UMA 100
            ' they are 2500 and 300.
            tUMA_25 = SUELDO_MINIMOUMA * 25
            tUMA_3 = SUELDO_MINIMOUMA * 3

            Dim dr() As DataRow
            ' Taking the first row in FECHA DESC order picks the most recent rate set in force at
            ' the period's start. With no row, every rate stays 0 and every quota below is 0.
            dr = dbPORCIMSS.Select("FECHA<=#" & PER.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If dr.Length > 0 Then
                Dim dw As DataRow
                dw = dr(0)

                ' These six columns are assigned without a DBNull check, so a null there throws
                ' InvalidCastException and goes to Catch before any concept is written. The last
                ' three fall back to 0 when null.
                POR_CFP = dw("cfp")
                POR_CPP = dw("cpp")
                POR_PDP = dw("pdp")
                POR_CRPP = dw("crpp")
                POR_IVP = dw("ivp")
                POR_GUARDERIA = dw("guard")
                SUELDO_MAXIMO_IV = dw("ivst")
                POR_RIESGO_EMP = IIf(Not IsDBNull(dw("retiro")) = True, dw("retiro"), 0)
                POR_CVP = IIf(Not IsDBNull(dw("cvp")) = True, dw("cvp"), 0)
                POR_AP_INF = IIf(Not IsDBNull(dw("APINF")) = True, dw("APINF"), 0)
            End If

            ' CInt rounds to the nearest even integer on halves, so a fractional DAUS of 2.5
            ' becomes 2.
            DIASI = CInt(CON("DAUS").Total)
            ' DIASI1 holds incapacity, DIASM and DIAST days. It is subtracted on its own for the
            ' fixed, in-kind, money and retirement quotas, and together with DIASI for the rest.
            DIASI1 = CInt(CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)


            ' Worked example: DVIG 7 with SEPD, DVAC, DPEND and DIASC all 0 gives DiasPagar = 7.
            DiasPagar = CON("DVIG").Total + CON("SEPD").Total + CON("DVAC").Total + CON("DPEND").Total + CON("DIASC").Total

            'Carga o extrae del grid de registros patronales si se cubre el riesgo de trabajo.
            'Si cubre el riesgo se obtiene su prima, en caso de no cubrir el riesgo prima = 0.
            Dim _drRegPat As DataRow() = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' Only the first row matching the worker's key is used. With no row, ES_PAT is 0, so
            ' GPO_PAT is 0.
            If _drRegPat.Length > 0 Then
                Dim dr_regPat As DataRow = _drRegPat(0)
                ES_PAT = dr_regPat("RIESGO_TRABAJO")
            Else
                ES_PAT = 0
            End If

            'Cuota fija patronal
            FIX_CFP = SUELDO_MINIMOUMA * (DiasPagar - DIASI1) * (POR_CFP / 100)

            'Cuota de prestaciones en especie patronal
            If mTRABAJADOR.SueldoIntegrado > tUMA_3 Then
                ' Only the part of the salary above three UMAs is charged: SueldoIntegrado 400,
                ' tUMA_3 300 and 7 days give 100 × 7 × POR_CPP / 100.
                VAR_PAT = ((mTRABAJADOR.SueldoIntegrado - tUMA_3) * (DiasPagar - DIASI1) * (POR_CPP / 100))
            Else
                VAR_PAT = 0
            End If

            'Prestaciones en dinero patronal
            TOTIMSS = mTRABAJADOR.SueldoIntegrado * (DiasPagar - DIASI1) * (POR_PDP / 100)

            'Cuota de retiro patronal
            RET_PAT = mTRABAJADOR.SueldoIntegrado * (DiasPagar - DIASI1) * (POR_CRPP / 100)

            'Cuota de riesgo de trabajo patronal
            GPO_PAT = mTRABAJADOR.SueldoIntegrado * (DiasPagar - (DIASI + DIASI1)) * (ES_PAT / 100)

            'Invalidez y vida patronal
            If mTRABAJADOR.SueldoIntegrado >= tUMA_25 Then
                ' At or above 25 UMAs, the salary is replaced by UMA × ivst. With UMA 100 and ivst
                ' 25, that is 2500 per day, whatever SueldoIntegrado is.
                RIESGO2 = SUELDO_MINIMOUMA * SUELDO_MAXIMO_IV * (DiasPagar - (DIASI + DIASI1)) * (POR_IVP / 100)
            Else
                RIESGO2 = mTRABAJADOR.SueldoIntegrado * (DiasPagar - (DIASI + DIASI1)) * (POR_IVP / 100)
            End If

            'Cuota de guarderia
            GUARDERIA2 = mTRABAJADOR.SueldoIntegrado * (DiasPagar - (DIASI + DIASI1)) * (POR_GUARDERIA / 100)

            ' Applies the same 25-UMA cap to the CV and APINF figures. TOT_PREST_EN_DINERO is the
            ' only one that multiplies by the full DiasPagar, with no days removed.
            If mTRABAJADOR.SueldoIntegrado >= tUMA_25 Then
                TOT_PREST_FIJAS_EMPRESA = SUELDO_MINIMOUMA * SUELDO_MAXIMO_IV * (DiasPagar - (DIASI + DIASI1)) * (POR_CVP / 100)
                TOT_PREST_EN_DINERO = SUELDO_MINIMOUMA * SUELDO_MAXIMO_IV * DiasPagar * (POR_AP_INF / 100)
            Else
                TOT_PREST_FIJAS_EMPRESA = mTRABAJADOR.SueldoIntegrado * (DiasPagar - (DIASI + DIASI1)) * (POR_CVP / 100)
                TOT_PREST_EN_DINERO = mTRABAJADOR.SueldoIntegrado * DiasPagar * (POR_AP_INF / 100)
            End If

            'Salvar conceptos necesarios para los siguintes calculos de provisiones.
            CON("PROIV").Total = RIESGO2
            CON("PROCV").Total = TOT_PREST_FIJAS_EMPRESA

            ' A missing rate row leaves every percentage at 0, so each part and PIMSP come out as
            ' 0.
            CON("PIMSP").Total = FIX_CFP + VAR_PAT + TOTIMSS + RET_PAT + GPO_PAT + RIESGO2 + GUARDERIA2 + TOT_PREST_FIJAS_EMPRESA

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the INFONAVIT provision as SueldoIntegrado × (DiasPagar − DAUS) × 0.05. For
    ''' example, 400 × (7 − 0) × 0.05 = 140. If DAUS exceeds DiasPagar, the result is negative.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DIASI As Integer
            Dim DiasPagar As Double

            DIASI = CInt(CON("DAUS").Total)

            DiasPagar = CON("DVIG").Total + CON("SEPD").Total + CON("DVAC").Total + CON("DPEND").Total + CON("DIASC").Total

            'Cuota de infonavit de provision
            CON("PINFP").Total = TRABAJADOR.SueldoIntegrado * (DiasPagar - DIASI) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Variables
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Completed years of service plus one: a December hire with a period ending the next
            ' January gets 0 + 1 = 1.
            Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dias_aguinaldo As Integer = 0
            Dim prov_aguinaldo As Double = 0

            'Obtener factor de integracion
            Dim _dr() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If _dr.Length > 0 Then
                Dim dr As DataRow = _dr(0)
                dias_aguinaldo = dr("dias_aguinaldo")

                ' Worked example: 15 aguinaldo days, DNOM 7, DPEND 0, SEPD 0 and SueldoDiario 200
                ' give 15 / 365 × 7 × 200 ≈ 57.53.
                prov_aguinaldo = (dias_aguinaldo / 365) * (CON("DNOM").Total + CON("DPEND").Total + CON("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If

            'Salvar conceptos necesarios para los siguintes calculos de provisiones.
            CON("PROAG").Total = prov_aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but writes the result into
    ''' AGUI, so both concepts get identical values for the same inputs.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Variables
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dias_aguinaldo As Integer = 0
            Dim prov_aguinaldo As Double = 0

            'Obtener factor de integracion
            Dim _dr() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If _dr.Length > 0 Then
                Dim dr As DataRow = _dr(0)
                dias_aguinaldo = dr("dias_aguinaldo")

                prov_aguinaldo = (dias_aguinaldo / 365) * (CON("DNOM").Total + CON("DPEND").Total + CON("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If

            'Salvar concepto necesario para el siguiente calculo de neto
            CON("AGUI").Total = prov_aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the aguinaldo formula with dias_vacaciones from the same integration row. For example,
    ''' 12 days with 7 paid days at 200 gives 12 / 365 × 7 × 200 ≈ 46.03.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Variables
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dias_vacaciones As Integer = 0
            Dim prov_vacaciones As Double = 0

            'Obtener factor de integracion
            Dim _dr() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If _dr.Length > 0 Then
                Dim dr As DataRow = _dr(0)
                dias_vacaciones = dr("dias_vacaciones")

                prov_vacaciones = (dias_vacaciones / 365) * (CON("DNOM").Total + CON("DPEND").Total + CON("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If

            'Salvar concepto necesario para el siguiente calculo de neto
            CON("PVAC").Total = prov_vacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Variables
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dias_vacaciones As Integer = 0
            Dim porcentaje_prima As Double = 0
            Dim prov_prima_vacacional As Double = 0

            'Obtener factor de integracion
            Dim _dr() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If _dr.Length > 0 Then
                Dim dr As DataRow = _dr(0)
                dias_vacaciones = dr("dias_vacaciones")
                porcentaje_prima = dr("porcentaje_prima")

                ' This is the vacation provision scaled by porcentaje_prima / 100. Continuing the
                ' example with 25 percent: 46.03 × 0.25 ≈ 11.51.
                prov_prima_vacacional = (dias_vacaciones / 365) * (CON("DNOM").Total + CON("DPEND").Total + CON("SEPD").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
            End If

            'Salvar concepto necesario para el siguiente calculo de neto
            CON("PROPV").Total = prov_prima_vacacional
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Variables
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DIASI As Integer = CInt(CON("DAUS").Total)
            Dim DiasPagar As Double = CON("DVIG").Total + CON("SEPD").Total + CON("DVAC").Total + CON("DPEND").Total + CON("DIASC").Total
            ' Uses the same day base as INFONAVIT, with a 0.02 multiplier: 400 × 7 × 0.02 = 56.
            Dim prov_sar As Double = mTRABAJADOR.SueldoIntegrado * (DiasPagar - DIASI) * 0.02

            'Salvar concepto necesario para el siguiente calculo de neto
            CON("SAR").Total = prov_sar
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes PERC and NOGR and then scans every concept once. A concept counts toward PERC when
    ''' its type is P and Totaliza is set, and toward NOGR when its type is P and its class is
    ''' AJUSTE. A concept meeting both tests is added to both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            Dim CON As CLS_CONCEPTO

            For Each CON In mCONCEPTOS
                ' Trim removes padding before the comparison, but the comparison itself is exact,
                ' so a lowercase p or AJUSTE in another case is not counted.
                If CON.TipoConcepto.Trim = "P" And CON.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += CON.Total
                End If

                If CON.TipoConcepto.Trim = "P" And CON.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += CON.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
