' Computes payroll concept totals for one worker and one period, reading and writing entries of a
' shared concept collection by code key such as "DVIG", "DAUS" or "DNOM". The results go back only
' through that collection, and the functions never set their own return value. Some methods read
' the global gPARAMS02 settings and the MOD_TABLAS lookup tables. Order of calls matters:
' c_SEPD_SeptimoDia reads DVIG written by c_DVIG_DiasTrabajados, DAUS is written by both
' c_DAUS_DiasAusentismos and c_SEPD_SeptimoDia and is read by the provisions, and
' c_PERC_PERCEPCIONES_ sums whatever totals exist when it runs. Each method catches its own
' exception and shows it in a message box, so totals written before the failure stay as they are.
Imports MinetraLogic
Imports MinetraLogic.MOD_CALCULOS_NOMINA
Imports System.Data
Imports System.Convert
Imports System.DateTime
Imports System.Windows.Forms
Imports MinetraLogic.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CALDENOR2
    Implements I_FORMULARIO

#Region "CRUCERO"

#Region "Funciones Privadas"

    ''' <summary>
    ''' A captured DVIG keeps its typed Cap1. Otherwise DVIG is the worker's DiasTrabajados minus
    ''' DVAC, DIASC and DPXP, with an adjustment for "Q" periods and a floor at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim mDVIV_VIP As Double = 0
        Dim mDIAS_DES As Double = 0

        Try

            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS

            If gCONCEPTOS.Item("DVIG").Capturado Then
                gCONCEPTOS.Item("DVIG").Total = gCONCEPTOS.Item("DVIG").Cap1
            Else
                mDVIV_VIP = gCONCEPTOS.Item("DVAC").Total + gCONCEPTOS.Item("DIASC").Total + gCONCEPTOS.Item("DPXP").Total
                ' This sum of five absence concepts is used only in the PagoVigencia "NO" test
                ' below and is never subtracted from DVIG.
                mDIAS_DES = gCONCEPTOS.Item("DIASF").Total + gCONCEPTOS.Item("DIASO").Total + gCONCEPTOS.Item("DIASP").Total + gCONCEPTOS.Item("DIASR").Total + gCONCEPTOS.Item("DIASS").Total
                ' Example: 15 days worked, DVAC 2, DIASC 1, DPXP 0 gives DVIG 12.
                gCONCEPTOS.Item("DVIG").Total = gTRABAJADOR.DiasTrabajados - mDVIV_VIP

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Only the first letter of Categoria is tested. When those absences exceed the
                    ' days worked, the earlier subtraction is discarded. For example, with 15 days
                    ' worked and a sum of 16, DVIG becomes 15.
                    If (Mid(gPERIODO.Categoria, 1, 1) = "Q") And (mDIAS_DES > gTRABAJADOR.DiasTrabajados) Then
                        ' PARA QUE QUINCENALES NO PAGAN DOMINICALES.
                        gCONCEPTOS.Item("DVIG").Total = gTRABAJADOR.DiasTrabajados
                    End If

                End If

                ' PARA EVITAR NEGATIVO.
                If gCONCEPTOS.Item("DVIG").Total < 0 Then gCONCEPTOS.Item("DVIG").Total = 0

            End If

        Catch ex As Exception
            ' The message names the worker key, and DVIG keeps whatever value it held when the
            ' exception was raised.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + gTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives SEPD from DNOM and DVIG, divided by six, and then rewrites DAUS. Call it after
    ''' c_DVIG_DiasTrabajados, because it reads the DVIG total.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mSEPD_PAUSADO As Object
        Dim mDIAS_VIG As Integer = 0
        Dim mSABADO As Integer
        Dim mDOMINGO As Integer

        Try

            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                mSEPD_PAUSADO = gCONCEPTOS.Item("DNOM").Total / 6
            Else
                mSEPD_PAUSADO = gCONCEPTOS.Item("DVIG").Total / 6
            End If

            ' Cap1 is overwritten here even when SEPD was captured. Example: DNOM 15 gives a Cap1
            ' of 2.5, and DVIG 12 gives a Total of 2.
            gCONCEPTOS.Item("SEPD").Cap1 = gCONCEPTOS.Item("DNOM").Total / 6
            gCONCEPTOS.Item("SEPD").Total = gCONCEPTOS.Item("DVIG").Total / 6

            ' A period of exactly seven days earns no SEPD, so both values are zeroed after being
            ' set.
            If gPERIODO.Dias = 7 Then
                gCONCEPTOS.Item("SEPD").Cap1 = 0
                gCONCEPTOS.Item("SEPD").Total = 0
            End If

            ' This replaces any DAUS set by c_DAUS_DiasAusentismos earlier, so whichever of the
            ' two runs last decides DAUS. Under "NO" it is the sum of eight absence concepts;
            ' otherwise it is a fixed 7.
            If gPARAMS02.PagoVigencia = "NO" Then

                gCONCEPTOS.Item("DAUS").Total = gCONCEPTOS.Item("DIASF").Total + gCONCEPTOS.Item("DINCAP").Total + gCONCEPTOS.Item("DIASM").Total + gCONCEPTOS.Item("DIAST").Total + gCONCEPTOS.Item("DIASO").Total + gCONCEPTOS.Item("DIASP").Total + gCONCEPTOS.Item("DIASR").Total + gCONCEPTOS.Item("DIASS").Total

            Else

                ' c_PINFP, c_SAR and c_PIMSP subtract DAUS from the period days. With this value a
                ' 15-day period leaves 15 - 7 = 8 days in those provisions.
                gCONCEPTOS.Item("DAUS").Total = 7

            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" + gTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A typed DAUS wins when Cap1 is nonzero, even if Capturado is false. Otherwise DAUS comes
    ''' from the worker's DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS

            If gCONCEPTOS.Item("DAUS").Cap1 <> 0 Or gCONCEPTOS.Item("DAUS").Capturado Then
                gCONCEPTOS.Item("DAUS").Total = gCONCEPTOS.Item("DAUS").Cap1
            Else
                gCONCEPTOS.Item("DAUS").Total = gTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date falls inside the period. Each
    ''' matching row adds one day to DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gPERIODO As CLS_PERIODO
        Dim w_AUSENTISMO As DataTable
        Dim mFILTRO_AUSENTISMO As String
        Dim matAUSENTISMO() As DataRow
        Dim mNUM_REGISTROS_AUSENT As Integer

        Try

            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS
            gPERIODO = mPERIODO

            ' When the worker has no absence table, the count keeps its Integer default of 0, so
            ' DPE is still written as 0.
            w_AUSENTISMO = gTRABAJADOR.GetAusentismos()

            If w_AUSENTISMO IsNot Nothing Then

                ' The period bounds are month-first date literals between # signs, and both ends
                ' are inclusive. Only type 'PE' matches the IN list.
                mFILTRO_AUSENTISMO = "(fecha_ausentismo>=#" & Format(gPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(gPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                matAUSENTISMO = w_AUSENTISMO.Select(mFILTRO_AUSENTISMO)
                mNUM_REGISTROS_AUSENT = matAUSENTISMO.Length

            End If

            ' Example: three 'PE' rows dated inside the period give DPE 3, whatever their other
            ' columns hold.
            gCONCEPTOS.Item("DPE").Total = mNUM_REGISTROS_AUSENT

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' DDESC is always copied from the worker, because this method has no captured-value check,
    ''' unlike DAUS and DINCAP.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            gCONCEPTOS = mCONCEPTOS
            gCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " + ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Uses the same rule as DAUS: a nonzero or captured Cap1 overrides the worker's
    ''' DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            gCONCEPTOS = mCONCEPTOS

            If gCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or gCONCEPTOS.Item("DINCAP").Capturado Then
                gCONCEPTOS.Item("DINCAP").Total = gCONCEPTOS.Item("DINCAP").Cap1
            Else
                gCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the PIMSP provision from eight components. Each component is a wage base times a day
    ''' count times a percentage. The rates come from the newest dbPORCIMSS row, and the risk rate
    ''' comes from the worker's registro patronal row. PROIV and PROCV are also stored on their own.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gPERIODO As CLS_PERIODO
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim qFILTRO_POR As String
        Dim matPORCIMSS() As DataRow
        Dim dbPORCIMSS_ As DataRow
        Dim mCFP, mCPP, mPDP, mCRPP As Double
        Dim mTSMG_ADM, mTSMG_25VC, mTSMG_3VC As Double
        Dim mIVP, mGUARD, mIVPP As Double
        Dim mDIAS_IMSS, mDIAS_AUSENTISMO As Integer
        Dim matREGISTRO_PATRONAL() As DataRow
        Dim mRIESGO_TRABAJO As Double = 0
        Dim mCUOTA_FIJA, mCUOTA_EXCEDENTE, mPRESTACIONES_DINERO, mGASTOS_MEDICOS, mRIESGO, mPROIV, mGUARDERIAS, mPROCV, mAPORTACION_INF As Double

        Dim mRETIRO_SAR, mCVP, mAPINF As Double


        Try

            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS
            gTRABAJADOR = mTRABAJADOR

            ' The base is UMA_Diario when PIMSP.AplicaUma is "SI" and SalarioMinimoDf otherwise.
            ' Example: a base of 100 gives thresholds of 2500 (25 times) and 300 (3 times).
            mTSMG_ADM = IIf(gCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mTSMG_25VC = mTSMG_ADM * 25
            mTSMG_3VC = mTSMG_ADM * 3

            'CALCULOS PARA COMPAÑIA
            '----------------------------------------------------------------------------------------------
            Dim mDIAS_MES As Integer = DateTime.DaysInMonth(DateAndTime.Year(gPERIODO.FechaInicial), DateAndTime.Month(gPERIODO.FechaInicial))
            ' mDIAS_COM stays 0 in this method, so PIMSP never gets the extra day that the other
            ' provisions may add.
            Dim mDIAS_COM As Integer = 0

            ' Rows dated up to now are sorted newest first, so element 0 holds the current rates.
            ' If no row matches, every rate stays 0 and only the risk component can be nonzero.
            qFILTRO_POR = "FECHA<='" & DateAndTime.Now & "'"
            matPORCIMSS = MOD_TABLAS.dbPORCIMSS.Select(qFILTRO_POR, "FECHA DESC")

            If matPORCIMSS.Length > 0 Then

                dbPORCIMSS_ = matPORCIMSS(0)
                mCFP = dbPORCIMSS_("cfp")
                mCPP = dbPORCIMSS_("cpp")
                mPDP = dbPORCIMSS_("pdp")
                mCRPP = dbPORCIMSS_("crpp")
                mIVP = dbPORCIMSS_("ivp")
                mGUARD = dbPORCIMSS_("guard")
                mIVPP = dbPORCIMSS_("ivst")
                ' Only retiro, cvp and APINF tolerate DBNull as 0. A null in the other rate
                ' columns fails the conversion, goes to the catch, and leaves PIMSP unchanged.
                mRETIRO_SAR = IIf(IsDBNull(dbPORCIMSS_("retiro")) = False, dbPORCIMSS_("retiro"), 0)
                mCVP = IIf(IsDBNull(dbPORCIMSS_("cvp")) = False, dbPORCIMSS_("cvp"), 0)
                mAPINF = IIf(IsDBNull(dbPORCIMSS_("APINF")) = False, dbPORCIMSS_("APINF"), 0)
            End If
            '----------------------------------------------------------------------------------------------

            mDIAS_AUSENTISMO = gCONCEPTOS.Item("DAUS").Total - gCONCEPTOS.Item("DINCAP").Total
            ' Incapacity days come from DINCAP and the remaining absence days from DAUS minus
            ' DINCAP, so their sum equals DAUS. Example: DAUS 3 and DINCAP 1 in a 15-day period
            ' leave 14 days for the first four components and 12 for the rest.
            mDIAS_IMSS = gCONCEPTOS.Item("DINCAP").Total

            ' aqui toma el riesgo de trabajo de registro patronal-trabajador.
            matREGISTRO_PATRONAL = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave + "'")

            ' The first row for the worker key supplies RIESGO_TRABAJO. With no row the risk
            ' component is 0.
            If matREGISTRO_PATRONAL.Length > 0 Then
                mRIESGO_TRABAJO = matREGISTRO_PATRONAL(0)("RIESGO_TRABAJO")
            Else
                mRIESGO_TRABAJO = 0
            End If

            ' {ENFERMEDAD Y MATERNIDAD - Cuota patronal fija}
            mCUOTA_FIJA = mTSMG_ADM * (gPERIODO.Dias + mDIAS_COM - mDIAS_IMSS) * (mCFP / 100)

            ' {ENFERMEDAD Y MATERNIDAD - Cuota patronal excedente}
            If (mTRABAJADOR.SueldoIntegrado > mTSMG_3VC) Then
                ' Only the integrated wage above three times the base is charged. Example: a wage
                ' of 500 with a base of 100 charges 200 per day over the 14 days.
                mCUOTA_EXCEDENTE = (mTRABAJADOR.SueldoIntegrado - mTSMG_3VC) * (gPERIODO.Dias + mDIAS_COM - mDIAS_IMSS) * (mCPP / 100)
            Else
                mCUOTA_EXCEDENTE = 0
            End If

            ' {ENFERMEDAD Y MATERNIDAD - Prestaciones en dinero}
            mPRESTACIONES_DINERO = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + mDIAS_COM - mDIAS_IMSS) * (mPDP / 100)

            ' {ENFERMEDAD Y MATERNIDAD - Gastos medicos pensionados}
            mGASTOS_MEDICOS = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + mDIAS_COM - mDIAS_IMSS) * (mCRPP / 100)

            ' {RIESGO DE TRABAJO}
            mRIESGO = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + mDIAS_COM - (mDIAS_IMSS + mDIAS_AUSENTISMO)) * (mRIESGO_TRABAJO / 100)

            ' {INVALIDEZ Y VIDA}
            If mTRABAJADOR.SueldoIntegrado >= mTSMG_25VC Then
                ' At or above 25 times the base, the wage is replaced by the base times the ivst
                ' column. This branch also leaves out mDIAS_COM, unlike the one below.
                mPROIV = mTSMG_ADM * mIVPP * (gPERIODO.Dias - (mDIAS_IMSS + mDIAS_AUSENTISMO)) * (mIVP / 100)
            Else
                mPROIV = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + mDIAS_COM - (mDIAS_IMSS + mDIAS_AUSENTISMO)) * (mIVP / 100)
            End If

            ' {GUARDERIAS}
            mGUARDERIAS = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + mDIAS_COM - (mDIAS_IMSS + mDIAS_AUSENTISMO)) * (mGUARD / 100)

            ' {CESANTIA Y VEJEZ} y {APORTACION INFONAVIT}
            If (mTRABAJADOR.SueldoIntegrado >= mTSMG_25VC) Then
                ' Uses the same 25-times switch as invalidez, this time for the cvp rate. The
                ' Infonavit amount uses DNOM plus DPEND days instead of period days.
                mPROCV = mTSMG_ADM * mIVPP * (gPERIODO.Dias + mDIAS_COM - (mDIAS_IMSS + mDIAS_AUSENTISMO)) * (mCVP / 100)
                mAPORTACION_INF = (mTSMG_ADM * mIVPP) * (gCONCEPTOS.Item("DNOM").Total + gCONCEPTOS.Item("DPEND").Total + mDIAS_COM) * (mAPINF / 100)
            Else
                mPROCV = mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + mDIAS_COM - (mDIAS_IMSS + mDIAS_AUSENTISMO)) * (mCVP / 100)
                mAPORTACION_INF = mTRABAJADOR.SueldoIntegrado * (gCONCEPTOS.Item("DNOM").Total + gCONCEPTOS.Item("DPEND").Total + mDIAS_COM) * (mAPINF / 100)
            End If

            gCONCEPTOS.Item("PROIV").Total = mPROIV
            gCONCEPTOS.Item("PROCV").Total = mPROCV
            ' PIMSP adds eight parts. PROIV and PROCV are both inside this sum and stored
            ' separately above.
            gCONCEPTOS.Item("PIMSP").Total = mCUOTA_FIJA + mCUOTA_EXCEDENTE + mPRESTACIONES_DINERO + mGASTOS_MEDICOS + mRIESGO + mPROIV + mGUARDERIAS + mPROCV

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes PINFP as 5 percent of the integrated wage over the period days plus any extra day,
    ''' minus DAUS.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO

        Dim mDIAS_INF As Integer

        Try

            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS
            gPERIODO = mPERIODO

            Dim mDIAS_MES_INF As Integer = DateTime.DaysInMonth(DateAndTime.Year(gPERIODO.FechaInicial), DateAndTime.Month(gPERIODO.FechaInicial))
            Dim mDIAS_COM_INF As Integer = 0

            ' The extra day applies only when all five conditions hold: the month of FechaInicial
            ' has 31 days, the category starts with "Q", the period is marked IsMesFin, the worker
            ' type starts with "C", and PagoConfianza is on. VB And evaluates every operand.
            If (mDIAS_MES_INF = 31 And Mid(gPERIODO.Categoria, 1, 1) = "Q" And gPERIODO.IsMesFin And Mid(gTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                mDIAS_COM_INF = 1
            End If

            mDIAS_INF = gCONCEPTOS.Item("DAUS").Total
            ' Example: a wage of 400, a 15-day period, an extra day of 1 and DAUS 2 give 400 × 14
            ' × 0.05 = 280.
            gCONCEPTOS.Item("PINFP").Total = gTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + mDIAS_COM_INF - mDIAS_INF) * (5 / 100)


        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the PROAG provision as dias_aguinaldo/365 of the DNOM plus DPEND days at the daily
    ''' wage. It adds no extra day, unlike c_AGUI_PROVISION_AGUINALDO_.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim qFILTRO_PRESTA As String
        Dim matTIPOSINTEGRACION() As DataRow
        Dim dbTIPOSINTEGRACION_ As DataRow

        Dim mDIAS_AGUINALDO As Integer
        Dim mPROVISION As Double = 0

        Dim mANTIGUEDAD As Integer

        Try

            gCONCEPTOS = mCONCEPTOS

            ' ARMA EL FILTRO PARA LA BUSQUEDA
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            ' Seniority is completed years plus one, matched as a quoted string together with the
            ' trimmed worker type. If AniosCumplidos returns 2, the row with antiguedad 3 is used.
            qFILTRO_PRESTA = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'"
            matTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select(qFILTRO_PRESTA)

            ' Without a matching row the provision stays 0 and PROAG is written as 0.
            If matTIPOSINTEGRACION.Length > 0 Then
                dbTIPOSINTEGRACION_ = matTIPOSINTEGRACION(0)

                mDIAS_AGUINALDO = dbTIPOSINTEGRACION_("dias_aguinaldo")

                ' Example: 15 days of aguinaldo, DNOM 15, DPEND 0 and a daily wage of 300 give
                ' 15/365 × 15 × 300 ≈ 184.93.
                mPROVISION = (mDIAS_AGUINALDO / 365) * (gCONCEPTOS.Item("DNOM").Total + gCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

            End If

            gCONCEPTOS.Item("PROAG").Total = mPROVISION

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same lookup as c_PROAG_PROVISION_AGUINALDO_, adds the extra day under the same
    ''' five-part rule as PINFP, and writes the result to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO

        Dim qFILTRO_PRESTA As String
        Dim matTIPOSINTEGRACION() As DataRow
        Dim dbTIPOSINTEGRACION_ As DataRow

        Dim mDIAS_AGUINALDO As Integer
        Dim mAGUINALDO As Double = 0

        Dim mANTIGUEDAD As Integer

        Dim mDIAS_COM As Integer = 0

        Try

            gCONCEPTOS = mCONCEPTOS
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO

            Dim mDIAS_MES As Integer = DateTime.DaysInMonth(DateAndTime.Year(gPERIODO.FechaInicial), DateAndTime.Month(gPERIODO.FechaInicial))

            If (mDIAS_MES = 31 And Mid(gPERIODO.Categoria, 1, 1) = "Q" And gPERIODO.IsMesFin And Mid(gTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                mDIAS_COM = 1
            End If

            ' ARMA EL FILTRO PARA LA BUSQUEDA

            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            qFILTRO_PRESTA = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'"
            matTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select(qFILTRO_PRESTA)

            If matTIPOSINTEGRACION.Length > 0 Then
                dbTIPOSINTEGRACION_ = matTIPOSINTEGRACION(0)

                mDIAS_AGUINALDO = dbTIPOSINTEGRACION_("dias_aguinaldo")
                ' Example: 15 days of aguinaldo, DNOM 15, DPEND 0, an extra day of 1 and a wage of
                ' 300 give 15/365 × 16 × 300 ≈ 197.26.
                mAGUINALDO = (mDIAS_AGUINALDO / 365) * (gCONCEPTOS.Item("DNOM").Total + gCONCEPTOS.Item("DPEND").Total + mDIAS_COM) * mTRABAJADOR.SueldoDiario
            End If

            gCONCEPTOS.Item("AGUI").Total = mAGUINALDO

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the seniority lookup, reads dias_vacaciones, adds the optional extra day, and writes
    ''' the result to PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO
        Dim qFILTRO_PRESTA As String
        Dim matTIPOSINTEGRACION() As DataRow
        Dim dbTIPOSINTEGRACION_ As DataRow
        Dim mDIAS_VACACIONES As Integer
        Dim mVACACIONES As Double = 0
        Dim mANTIGUEDAD As Integer
        Dim mDIAS_COM As Integer = 0

        Try

            gCONCEPTOS = mCONCEPTOS
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO

            Dim mDIAS_MES As Integer = DateTime.DaysInMonth(DateAndTime.Year(gPERIODO.FechaInicial), DateAndTime.Month(gPERIODO.FechaInicial))

            If (mDIAS_MES = 31 And Mid(gPERIODO.Categoria, 1, 1) = "Q" And gPERIODO.IsMesFin And Mid(gTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                mDIAS_COM = 1
            End If

            ' ARMA EL FILTRO PARA LA BUSQUEDA
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            qFILTRO_PRESTA = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'"
            matTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select(qFILTRO_PRESTA)

            ' If no row matches the worker type and seniority, PVAC is set to 0.
            If matTIPOSINTEGRACION.Length > 0 Then

                dbTIPOSINTEGRACION_ = matTIPOSINTEGRACION(0)
                mDIAS_VACACIONES = dbTIPOSINTEGRACION_("dias_vacaciones")
                mVACACIONES = (mDIAS_VACACIONES / 365) * (gCONCEPTOS.Item("DNOM").Total + gCONCEPTOS.Item("DPEND").Total + mDIAS_COM) * mTRABAJADOR.SueldoDiario

            End If

            gCONCEPTOS.Item("PVAC").Total = mVACACIONES


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies porcentaje_prima to the vacation-day share of DNOM plus DPEND at the daily wage. It
    ''' adds no extra day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim qFILTRO_PRESTA As String
        Dim matTIPOSINTEGRACION() As DataRow
        Dim dbTIPOSINTEGRACION_ As DataRow
        Dim mDIAS_VACACIONES As Integer
        Dim mPJE_PRIMA_VAC As Double
        Dim mPRIMA_VAC As Double = 0
        Dim mANTIGUEDAD As Integer

        Try

            gCONCEPTOS = mCONCEPTOS
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' ARMA EL FILTRO PARA LA BUSQUEDA
            qFILTRO_PRESTA = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'"
            matTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select(qFILTRO_PRESTA)

            If matTIPOSINTEGRACION.Length > 0 Then
                dbTIPOSINTEGRACION_ = matTIPOSINTEGRACION(0)

                mDIAS_VACACIONES = dbTIPOSINTEGRACION_("dias_vacaciones")
                mPJE_PRIMA_VAC = dbTIPOSINTEGRACION_("porcentaje_prima")
                ' Example: 12 vacation days, 25 percent, DNOM 15 and a wage of 300 give 12/365 ×
                ' 15 × 300 × 0.25 ≈ 36.99.
                mPRIMA_VAC = (mDIAS_VACACIONES / 365) * (gCONCEPTOS.Item("DNOM").Total + gCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPJE_PRIMA_VAC / 100)

            End If

            gCONCEPTOS.Item("PROPV").Total = mPRIMA_VAC

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes SAR as 2 percent of the integrated wage over the period days plus the extra day,
    ''' minus DAUS. The extra day follows the same rule as PINFP.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO

        Dim mSAR As Double
        Dim mDIAS_SAR As Integer

        Try

            gCONCEPTOS = mCONCEPTOS
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO

            Dim mDIAS_MES As Integer = DateTime.DaysInMonth(DateAndTime.Year(gPERIODO.FechaInicial), DateAndTime.Month(gPERIODO.FechaInicial))
            Dim mDIAS_COM As Integer = 0

            If (mDIAS_MES = 31 And Mid(gPERIODO.Categoria, 1, 1) = "Q" And gPERIODO.IsMesFin And Mid(gTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                mDIAS_COM = 1
            End If

            mDIAS_SAR = gCONCEPTOS.Item("DAUS").Total
            ' Example: a wage of 400, 15 days, no extra day and DAUS 2 give 400 × 13 × 0.02 = 104.
            mSAR = gTRABAJADOR.SueldoIntegrado * ((gPERIODO.Dias + mDIAS_COM) - mDIAS_SAR) * (2 / 100)
            gCONCEPTOS.Item("SAR").Total = mSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets a fixed AYDE amount only for an active worker of type "SAB" with the given company and
    ''' branch keys. In every other case AYDE is left untouched rather than zeroed.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc

        Dim mSD_COMISIONES As Double

        Try

            gCONCEPTOS = mCONCEPTOS
            gTRABAJADOR = mTRABAJADOR

            If gTRABAJADOR.Activo Then

                If gTRABAJADOR.TipoTrabajador.Trim = "SAB" Then

                    If ((((gTRABAJADOR.ClaveCompania.Trim = "003") And (gTRABAJADOR.ClaveSucursal.Trim = "043")))) Then
                        gCONCEPTOS.Item("AYDE").Total = 210
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " + ex.Message)
        End Try

    End Function

    'Conceptos totalizadores
    'Totalizar Percepciones
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim gCONCEPTO As CLS_CONCEPTO

        Try

            gCONCEPTOS = mCONCEPTOS

            ' Both totals are reset before the loop, so running the method again does not add onto
            ' earlier sums. Call it after all other concepts have their totals.
            gCONCEPTOS.Item("PERC").Total = 0
            gCONCEPTOS.Item("NOGR").Total = 0

            ' Walks every concept in the collection, including the totalizers themselves.
            For Each gCONCEPTO In gCONCEPTOS

                ' Only "P" concepts marked Totaliza add to PERC. The type code is trimmed before
                ' the comparison.
                If gCONCEPTO.TipoConcepto.Trim = "P" And gCONCEPTO.Totaliza Then
                    gCONCEPTOS.Item("PERC").Total += gCONCEPTO.Total
                End If

                ' An adjustment "P" concept that is also marked Totaliza counts in both PERC and
                ' NOGR.
                If gCONCEPTO.TipoConcepto.Trim = "P" And gCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    gCONCEPTOS.Item("NOGR").Total += gCONCEPTO.Total
                End If


            Next gCONCEPTO

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try

    End Function

#End Region

#End Region

End Class
