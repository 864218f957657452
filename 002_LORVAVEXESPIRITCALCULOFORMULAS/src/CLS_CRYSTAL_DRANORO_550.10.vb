' Computes payroll concepts for one worker in one period: day counts, social-security,
' housing-fund and retirement provisions, year-end bonus and vacation provisions, and the
' perceptions total. Each method reads concept totals from the shared concepts collection and
' writes its result into that collection's Total (sometimes Cap1) instead of returning it. Later
' methods read what earlier ones wrote, so call order matters. DAUS is written both by
' c_DAUS_DiasAusentismos and by c_SEPD_SeptimoDia, and it is then read by the IMSS, INFONAVIT and
' SAR provisions. Rates and lookup rows come from the global gPARAMS02, dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION. Any exception is caught and shown in a message box, and
' the concepts not yet written keep their previous values.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills DVIG with the effective worked days. A captured value (Capturado) is copied from Cap1
    ''' unchanged. Otherwise vacation, DIASC and DPXP days are subtracted from the worker's
    ''' DiasTrabajados; for example, 15 worked days with DVAC 2, DIASC 0 and DPXP 1 gives 12.
    ''' c_SEPD_SeptimoDia reads this total, so this method must run before it.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim m_DAUS As Double = 0
        Dim m_DPX As Double = 0

        Try

            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO
            mCONCEPTOSc = mCONCEPTOS

            If mCONCEPTOSc("DVIG").Capturado Then
                mCONCEPTOSc("DVIG").Total = mCONCEPTOSc("DVIG").Cap1
            Else
                ' Days subtracted from worked days to get DVIG.
                m_DAUS = mCONCEPTOSc("DVAC").Total + _
                         mCONCEPTOSc("DIASC").Total + _
                         mCONCEPTOSc("DPXP").Total
                ' This sum is never subtracted; it is only compared with worked days in the
                ' quincenal rule below.
                m_DPX = mCONCEPTOSc("DIASF").Total + _
                        mCONCEPTOSc("DIASO").Total + _
                        mCONCEPTOSc("DIASP").Total + _
                        mCONCEPTOSc("DIASR").Total + _
                        mCONCEPTOSc("DIASS").Total

                mCONCEPTOSc("DVIG").Total = mTRABAJADORc.DiasTrabajados - m_DAUS

                ' When PagoVigencia is "NO" and the period category starts with "Q", the
                ' subtraction is undone whenever the DIASF..DIASS days exceed the worked days.
                ' DVIG then becomes the full DiasTrabajados.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(mPERIODOc.Categoria, 1, 1) = "Q" And m_DPX > mTRABAJADORc.DiasTrabajados Then
                        mCONCEPTOSc("DVIG").Total = mTRABAJADORc.DiasTrabajados
                    End If
                End If

                ' Keeps DVIG from going negative when the subtracted days exceed the worked days,
                ' e.g. 5 worked days minus 7 gives 0.
                If mCONCEPTOSc("DVIG").Total < 0 Then mCONCEPTOSc("DVIG").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORc.Clave.Trim _
            & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the seventh-day (rest day) share as one sixth of the day counts. Cap1 takes DNOM/6
    ''' and Total takes DVIG/6, so 12 effective days give a Total of 2. The method also recomputes
    ''' DAUS. mBASE is assigned but not stored in any concept.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mBASE As Object
        Dim mDIAS As Integer = 0
        Dim mRESULTADO_VACACIONES As Double
        Try

            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO
            mCONCEPTOSc = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                mBASE = mCONCEPTOSc("DNOM").Total / 6
            Else
                mBASE = mCONCEPTOSc("DVIG").Total / 6
            End If

            mCONCEPTOSc("SEPD").Cap1 = mCONCEPTOSc("DNOM").Total / 6
            mCONCEPTOSc("SEPD").Total = mCONCEPTOSc("DVIG").Total / 6

            ' In 7-day periods both SEPD values are forced to zero, whatever the day counts.
            If mPERIODOc.Dias = 7 Then
                mCONCEPTOSc("SEPD").Cap1 = 0
                mCONCEPTOSc("SEPD").Total = 0
            End If


            ' This overwrites whatever c_DAUS_DiasAusentismos stored in DAUS. Whichever of the two
            ' methods runs last decides the DAUS seen by the provisions. With PagoVigencia "NO" it
            ' is the sum of eight absence and incapacity concepts. Otherwise it is the fixed value
            ' 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                mCONCEPTOSc("DAUS").Total = mCONCEPTOSc("DIASF").Total + _
                                            mCONCEPTOSc("DINCAP").Total + _
                                            mCONCEPTOSc("DIASM").Total + _
                                            mCONCEPTOSc("DIAST").Total + _
                                            mCONCEPTOSc("DIASO").Total + _
                                            mCONCEPTOSc("DIASP").Total + _
                                            mCONCEPTOSc("DIASR").Total + _
                                            mCONCEPTOSc("DIASS").Total
            Else
                mCONCEPTOSc("DAUS").Total = 7
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADORc.Clave.Trim _
            & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DAUS from the captured value when Cap1 is non-zero or Capturado is set; a captured zero
    ''' therefore still wins over the worker's value. Otherwise DAUS takes the worker's
    ''' DiasAusentismo. The annual, balance and overtime collections are accepted but not read.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS

            If mCONCEPTOSc("DAUS").Cap1 <> 0 Or mCONCEPTOSc("DAUS").Capturado Then
                mCONCEPTOSc("DAUS").Total = mCONCEPTOSc("DAUS").Cap1
            Else
                mCONCEPTOSc("DAUS").Total = mTRABAJADORc.DiasAusentismo


            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date lies within the period, both ends
    ''' inclusive, and stores the count in DPE. Each matching row counts as one day, so two rows on
    ''' the same date count twice.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOc As CLS_PERIODO
        Dim dtAusentismos As DataTable
        Dim drAusentismos() As DataRow
        Dim mFilter As String
        Dim mDiasPpe As Integer
        Try
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO

            dtAusentismos = mTRABAJADORc.GetAusentismos()

            ' When the worker has no absence table, mDiasPpe keeps its default of 0, so DPE is set
            ' to 0 rather than left unchanged.
            If Not dtAusentismos Is Nothing Then
                ' DataTable filter expressions take date literals between # signs, so the period
                ' bounds are formatted month first.
                mFilter = "(fecha_ausentismo>=#" & Format(mPERIODOc.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODOc.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                drAusentismos = dtAusentismos.Select(mFilter)
                mDiasPpe = drAusentismos.Length
            End If

            mCONCEPTOSc("DPE").Total = mDiasPpe

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC with no captured-value override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS

            mCONCEPTOSc("DDESC").Total = mTRABAJADORc.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-or-default rule as DAUS: a non-zero Cap1 or the Capturado flag wins, otherwise
    ''' DINCAP takes the worker's DiasIncapacidad. c_PIMSP_PROVISION_IMSS_ reads this value.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS

            If mCONCEPTOSc("DINCAP").Cap1 <> 0 Or mCONCEPTOSc("DINCAP").Capturado Then
                mCONCEPTOSc("DINCAP").Total = mCONCEPTOSc("DINCAP").Cap1
            Else
                mCONCEPTOSc("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the employer's IMSS contributions for the period as the sum of eight parts. It
    ''' also stores the invalidez and cesantía parts separately in PROIV and PROCV. It reads DAUS
    ''' and DINCAP, so the methods that set those concepts must run before it.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mPERIODOc As CLS_PERIODO
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim dr() As DataRow
        Dim drx As DataRow
        Dim mSBC_UMA As Double
        Dim mTOPE_TRESUMAS As Double
        Dim mTRES_UMAS As Double
        Dim mCUOTA_FIJA As Double
        Dim mCUOTA_TRASUMAS As Double
        Dim mDINERO_PRESTACIONES As Double
        Dim mAVANCE_PENSIONADOS As Double
        Dim mAVANCE_RIESGO_TRABAJO As Double
        Dim mINVALIDEZ_VIDA As Double
        Dim mGUARDERIA As Double
        Dim mINVALIDEZ_VIDA_SBC_INFONAVIT As Double
        Dim mRESULTADO_FINAL_CFP As Double
        Dim mRESULTADO_FINAL_CTP As Double
        Dim mRESULTADO_FINAL_IVP As Double
        Dim mRESULTADO_FINAL_INFONAVIT As Double
        Dim mRESULTADO_FINAL_RIESGO_TRABAJO As Double
        Dim mRetiro As Double
        Dim mCesantia As Double
        Dim mAportacionesAdicionales As Double
        Dim mdblRetiro As Double
        Dim mDiasBajas As Integer
        Dim mINCAPACIDADES As Integer
        Try
            mPERIODOc = mPERIODO
            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR
            ' The base is the daily UMA when the PIMSP concept's AplicaUma is "SI", otherwise the
            ' DF minimum wage. From it come the 3-base threshold for the excess quota and the
            ' 25-base ceiling for invalidez and cesantía.
            mSBC_UMA = IIf(mCONCEPTOSc("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mTOPE_TRESUMAS = mSBC_UMA * 25
            mTRES_UMAS = mSBC_UMA * 3

            Dim mCount As Integer = Date.DaysInMonth(Year(mPERIODOc.FechaInicial), Month(mPERIODOc.FechaInicial))
            Dim mImss31dias As Integer = 0
            ' Takes the most recent rate row dated no later than now. If no row matches, every
            ' rate stays 0 and so does every contribution.
            dr = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If dr.Length > 0 Then
                drx = dr(0)
                mCUOTA_FIJA = drx("cfp")
                mCUOTA_TRASUMAS = drx("cpp")
                mDINERO_PRESTACIONES = drx("pdp")
                mAVANCE_PENSIONADOS = drx("crpp")
                mINVALIDEZ_VIDA = drx("ivp")
                mGUARDERIA = drx("guard")
                mINVALIDEZ_VIDA_SBC_INFONAVIT = drx("ivst")
                ' Retiro, cesantía and APINF columns may be null; a null rate counts as 0.
                mRetiro = IIf(Not IsDBNull(drx("retiro")), drx("retiro"), 0)
                mCesantia = IIf(Not IsDBNull(drx("cvp")), drx("cvp"), 0)
                mAportacionesAdicionales = IIf(Not IsDBNull(drx("APINF")), drx("APINF"), 0)
            End If

            ' Absence days that are not incapacity days. They are subtracted only in the risk,
            ' invalidez, guardería and cesantía parts, while incapacity days are subtracted in
            ' every part.
            mDiasBajas = mCONCEPTOSc("DAUS").Total - mCONCEPTOSc("DINCAP").Total

            mINCAPACIDADES = mCONCEPTOSc("DINCAP").Total

            ' The work-risk rate comes from the worker's first employer-registration row; a worker
            ' with no row pays no risk premium.
            dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If dr.Length > 0 Then
                drx = dr(0)
                mAVANCE_RIESGO_TRABAJO = drx("RIESGO_TRABAJO")
            Else
                mAVANCE_RIESGO_TRABAJO = 0
            End If

            ' mImss31dias is never changed from 0 in this method, so every part counts plain
            ' period days. Fixed quota example: base 100, 15 days, 1 incapacity day, rate 20 gives
            ' 100 × 14 × 0.20 = 280.
            mRESULTADO_FINAL_CFP = mSBC_UMA * (mPERIODOc.Dias + mImss31dias - mINCAPACIDADES) * (mCUOTA_FIJA / 100)

            ' Only the part of the integrated salary above three bases pays this quota. For
            ' example, a salary of 400 with base 100 pays on 100 per day.
            If mTRABAJADORc.SueldoIntegrado > mTRES_UMAS Then
                mRESULTADO_FINAL_CTP = (mTRABAJADORc.SueldoIntegrado - mTRES_UMAS) * (mPERIODOc.Dias + mImss31dias - mINCAPACIDADES) * (mCUOTA_TRASUMAS / 100)
            Else
                mRESULTADO_FINAL_CTP = 0
            End If

            mRESULTADO_FINAL_IVP = (mTRABAJADORc.SueldoIntegrado * (mPERIODOc.Dias + mImss31dias - mINCAPACIDADES)) * (mDINERO_PRESTACIONES / 100)
            mRESULTADO_FINAL_INFONAVIT = (mTRABAJADORc.SueldoIntegrado * (mPERIODOc.Dias + mImss31dias - mINCAPACIDADES)) * (mAVANCE_PENSIONADOS / 100)
            mRESULTADO_FINAL_RIESGO_TRABAJO = (mTRABAJADORc.SueldoIntegrado * (mPERIODOc.Dias + mImss31dias - (mINCAPACIDADES + mDiasBajas))) * (mAVANCE_RIESGO_TRABAJO / 100)

            Dim mResultadoInvalidezVida As Double
            ' At or above the 25-base ceiling, invalidez and cesantía use base × ivst instead of
            ' the integrated salary. Below it, they use the salary itself.
            If mTRABAJADORc.SueldoIntegrado >= mTOPE_TRESUMAS Then
                mResultadoInvalidezVida = (mSBC_UMA * mINVALIDEZ_VIDA_SBC_INFONAVIT) * (mPERIODOc.Dias - (mINCAPACIDADES + mDiasBajas)) * (mINVALIDEZ_VIDA / 100)
            Else
                mResultadoInvalidezVida = (mTRABAJADORc.SueldoIntegrado * (mPERIODOc.Dias + mImss31dias - (mINCAPACIDADES + mDiasBajas))) * (mINVALIDEZ_VIDA / 100)
            End If

            Dim mResultadoGuarderia As Double = (mTRABAJADORc.SueldoIntegrado * (mPERIODOc.Dias + mImss31dias - (mINCAPACIDADES + mDiasBajas))) * (mGUARDERIA / 100)

            Dim mResultadoCesantia As Double
            Dim mResultadoAportacionesAdicionales As Double
            If mTRABAJADORc.SueldoIntegrado >= mTOPE_TRESUMAS Then
                mResultadoCesantia = (mSBC_UMA * mINVALIDEZ_VIDA_SBC_INFONAVIT) * (mPERIODOc.Dias + mImss31dias - (mINCAPACIDADES + mDiasBajas)) * (mCesantia / 100)
                ' Additional contributions are computed on DNOM + DPEND days, but they are not
                ' added to any concept below.
                mResultadoAportacionesAdicionales = (mSBC_UMA * mINVALIDEZ_VIDA_SBC_INFONAVIT) * (mCONCEPTOSc("DNOM").Total + mCONCEPTOSc("DPEND").Total + mImss31dias) * (mAportacionesAdicionales / 100)
            Else
                mResultadoCesantia = (mTRABAJADORc.SueldoIntegrado * (mPERIODOc.Dias + mImss31dias - (mINCAPACIDADES + mDiasBajas))) * (mCesantia / 100)
                mResultadoAportacionesAdicionales = (mTRABAJADORc.SueldoIntegrado * (mCONCEPTOSc("DNOM").Total + mCONCEPTOSc("DPEND").Total + mImss31dias)) * (mAportacionesAdicionales / 100)
            End If

            ' PROIV and PROCV repeat two parts that are also included in PIMSP.
            mCONCEPTOSc("PROIV").Total = mResultadoInvalidezVida
            mCONCEPTOSc("PROCV").Total = mResultadoCesantia
            mCONCEPTOSc("PIMSP").Total = mRESULTADO_FINAL_CFP + _
                     mRESULTADO_FINAL_CTP + _
                     mRESULTADO_FINAL_IVP + _
                     mRESULTADO_FINAL_INFONAVIT + _
                     mRESULTADO_FINAL_RIESGO_TRABAJO + _
                     mResultadoInvalidezVida + _
                     mResultadoGuarderia + _
                     mResultadoCesantia

        Catch ex As Exception

            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Housing-fund provision: 5% of the integrated salary over the period days, plus the 31st day
    ''' when it applies, minus the DAUS total. For example, salary 500, 15 days, +1, DAUS 2 gives
    ''' 500 × 14 × 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOc As CLS_PERIODO

            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            mPERIODOc = mPERIODO

            Dim mInfonavit31dias As Integer
            Dim mCount As Integer = Date.DaysInMonth(Year(mPERIODOc.FechaInicial), Month(mPERIODOc.FechaInicial))
            mInfonavit31dias = 0
            ' The 31st-day bonus day needs all of the following: the start month has 31 days, the
            ' category starts with "Q", the period closes the month, the worker type starts with
            ' "C", and PagoConfianza is set. The same rule appears in the bonus, vacation and SAR
            ' methods.
            If mCount = 31 And Mid(mPERIODOc.Categoria, 1, 1) = "Q" And mPERIODOc.IsMesFin And Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mInfonavit31dias = 1

            ' Assigning the Double total to an Integer rounds to the nearest whole number, with
            ' ties going to even, so fractional absence days are not counted exactly.
            Dim mINCAPACIDADES As Integer = mCONCEPTOSc("DAUS").Total

            mCONCEPTOSc("PINFP").Total = mTRABAJADORc.SueldoIntegrado _
                                     * (mPERIODOc.Dias + mInfonavit31dias - mINCAPACIDADES) _
                                     * (5 / 100)

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bonus provision: the yearly bonus days for the worker's type and seniority are prorated over
    ''' the DNOM + DPEND days paid at the daily salary. With no matching row, PROAG is set to 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mDiasAguinaldo() As DataRow
        Dim mRow As DataRow
        Dim mDiasAguinaldoAnual As Integer
        Dim mImporteAguinaldo As Double

        Try

            mCONCEPTOSc = mCONCEPTOS
            ' Completed years plus one. An employee hired late in one year still has seniority 1
            ' in the first periods of the next year.
            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Only the first matching row is used when several rows share a worker type and
            ' seniority.
            mDiasAguinaldo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")

            If mDiasAguinaldo.Length > 0 Then
                mRow = mDiasAguinaldo(0)
                mDiasAguinaldoAnual = mRow("dias_aguinaldo")
                ' Example: 15 bonus days a year, 15 paid days and a daily salary of 300 give
                ' 15/365 × 15 × 300 ≈ 184.93.
                mImporteAguinaldo = (mDiasAguinaldoAnual / 365) * (mCONCEPTOSc("DNOM").Total + mCONCEPTOSc("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            mCONCEPTOSc("PROAG").Total = mImporteAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same bonus proration as c_PROAG_PROVISION_AGUINALDO_, with the 31st day added to the paid
    ''' days when the bonus-day rule holds. The result is written to AGUI, not PROAG.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO
        Dim mDiasAguinaldo() As DataRow
        Dim mRow As DataRow
        Dim mDiasAguinaldoAnual As Integer
        Dim mImporteAguinaldo As Double

        Try

            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO


            Dim mCount As Integer = Date.DaysInMonth(Year(mPERIODOc.FechaInicial), Month(mPERIODOc.FechaInicial))
            Dim mAguinaldo31dias As Integer = 0
            If mCount = 31 And Mid(mPERIODOc.Categoria, 1, 1) = "Q" And mPERIODOc.IsMesFin And Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mAguinaldo31dias = 1

            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mDiasAguinaldo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")

            If mDiasAguinaldo.Length > 0 Then
                mRow = mDiasAguinaldo(0)
                mDiasAguinaldoAnual = mRow("dias_aguinaldo")
                mImporteAguinaldo = (mDiasAguinaldoAnual / 365) * (mCONCEPTOSc("DNOM").Total + mCONCEPTOSc("DPEND").Total + mAguinaldo31dias) * mTRABAJADOR.SueldoDiario
            End If

            mCONCEPTOSc("AGUI").Total = mImporteAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: the dias_vacaciones column of the same lookup row is prorated over the
    ''' paid days plus the possible 31st day, at the daily salary. For example, 12 days, 16 paid
    ''' days and a salary of 300 give 12/365 × 16 × 300 ≈ 157.81.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO
        Dim mDiasAguinaldo() As DataRow
        Dim mRow As DataRow
        Dim mDiasAguinaldoAnual As Integer
        Dim mImporteVacaciones As Double

        Try

            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO


            Dim mCount As Integer = Date.DaysInMonth(Year(mPERIODOc.FechaInicial), Month(mPERIODOc.FechaInicial))
            Dim mVacaciones31dias As Integer = 0
            If mCount = 31 And Mid(mPERIODOc.Categoria, 1, 1) = "Q" And mPERIODOc.IsMesFin And Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mVacaciones31dias = 1

            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mDiasAguinaldo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")

            If mDiasAguinaldo.Length > 0 Then
                mRow = mDiasAguinaldo(0)
                mDiasAguinaldoAnual = mRow("dias_vacaciones")
                mImporteVacaciones = (mDiasAguinaldoAnual / 365) * (mCONCEPTOSc("DNOM").Total + mCONCEPTOSc("DPEND").Total + mVacaciones31dias) * mTRABAJADOR.SueldoDiario
            End If

            mCONCEPTOSc("PVAC").Total = mImporteVacaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation-premium provision: prorated vacation days times the row's porcentaje_prima. For
    ''' example, 12 days, 15 paid days, salary 300 and a premium of 25 give 12/365 × 15 × 300 × 0.25
    ''' ≈ 36.99. No 31st day is added here.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mDiasVacaciones() As DataRow
        Dim mRow As DataRow
        Dim mDiasVacacionesAnual As Integer
        Dim mImporteVacaciones As Double
        Try

            mCONCEPTOSc = mCONCEPTOS

            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mDiasVacaciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")

            If mDiasVacaciones.Length > 0 Then
                mRow = mDiasVacaciones(0)
                mDiasVacacionesAnual = mRow("dias_vacaciones")
                Dim mPorcentajePrimaVacaciones As Double = mRow("porcentaje_prima")
                mImporteVacaciones = (mDiasVacacionesAnual / 365) * (mCONCEPTOSc("DNOM").Total + mCONCEPTOSc("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorcentajePrimaVacaciones / 100)
            End If
            mCONCEPTOSc("PROPV").Total = mImporteVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement provision: 2% of the integrated salary over the period days, plus the possible
    ''' 31st day, minus DAUS. DAUS is rounded to a whole number when it is assigned to the Integer
    ''' variable.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO

        Dim dr() As DataRow
        Dim drx As DataRow
        Dim mINCAPACIDADES As Integer
        Dim mSAR As Double
        Dim mRetiro As Integer
        Try

            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO


            Dim mSarParametrizado As Integer

            Dim mCount As Integer = Date.DaysInMonth(Year(mPERIODOc.FechaInicial), Month(mPERIODOc.FechaInicial))
            Dim mSAR31dias As Integer = 0
            If mCount = 31 And Mid(mPERIODOc.Categoria, 1, 1) = "Q" And mPERIODOc.IsMesFin And Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mSAR31dias = 1

            mINCAPACIDADES = mCONCEPTOSc("DAUS").Total

            mSAR = mTRABAJADOR.SueldoIntegrado _
                        * (mPERIODOc.Dias + mSAR31dias - mINCAPACIDADES) _
                        * (2 / 100)


            mCONCEPTOSc("SAR").Total = mSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for active workers of type "SAB" in company "003" and branch
    ''' "043". For every other worker AYDE is not written and keeps its earlier value.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORc As CLS_TRABAJADORc

        Try

            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR

            If mTRABAJADORc.Activo Then
                If mTRABAJADORc.TipoTrabajador.Trim = "SAB" Then
                    If mTRABAJADORc.ClaveCompania.Trim = "003" And mTRABAJADORc.ClaveSucursal.Trim = "043" Then
                        mCONCEPTOSc("AYDE").Total = 210
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals perceptions: every concept of type "P" flagged Totaliza is added to PERC, and every
    ''' type "P" concept of class "AJUSTE" is added to NOGR. A concept meeting both tests is counted
    ''' in both. It reads every concept's Total, so it must run after the concepts it totals.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCargo As CLS_CONCEPTO

        Try


            ' Both totals are reset first so that repeated runs do not accumulate on earlier
            ' results.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each mCargo In mCONCEPTOS
                If mCargo.TipoConcepto.Trim = "P" And mCargo.Totaliza Then
                    With mCONCEPTOS("PERC")
                        .Total += mCargo.Total
                    End With
                End If

                If mCargo.TipoConcepto.Trim = "P" And mCargo.ClaseCon.Trim = "AJUSTE" Then
                    With mCONCEPTOS("NOGR")

                        .Total += mCargo.Total

                    End With
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

End Class
