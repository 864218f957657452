' Computes one worker's payroll concepts for one period: day counts (worked days, seventh day,
' absences, special leave, rest days, incapacity), employer provisions (IMSS, INFONAVIT,
' aguinaldo, vacations, vacation premium, SAR), a sports allowance and the perception totals.
' Every method reads and writes the Total or Cap1 of entries in the shared
' CLS_COLLECTION_CONCEPTOS, looked up by concept code, so later methods depend on values stored by
' earlier ones. For example, the provisions read DAUS, DINCAP, DNOM and DPEND, and
' c_PERC_PERCEPCIONES_ sums whatever totals are already present. Rates and switches come from the
' global tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION and from the gPARAMS02
' settings. Each method catches its own exceptions and shows them in a message box instead of
' passing them on, which can leave a concept's Total unchanged or only partly computed.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Math
Imports MinetraLogic
Imports MinetraCore

' Interface para crear los metdos en esta clase
Partial Public Class CLS_CALDENOR_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Worked days for the period go into DVIG.Total. A captured DVIG wins outright; otherwise the
    ''' worker's DiasTrabajados is reduced by the DVAC, DIASC and DPXP totals, so those concepts
    ''' must already hold this period's values.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                    As Object
        '=============================================
        'DIAS_TRABAJADOR = PERIODO.DIAS - DIAS DE AUSENTISMO
        'TOTAL DIAS TRABAJOS EN EL PEROIDO
        '=============================================

        Dim mCON As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCONS As CLS_COLLECTION_CONCEPTOS
        Dim mDiasTotales As Double = 0
        Dim mDiasBaja As Double = 0

        Try
            mCON = mTRABAJADOR
            mPER = mPERIODO
            mCONS = mCONCEPTOS

            ' When the user has captured DVIG by hand, Cap1 is taken as the total and none of the
            ' derived day arithmetic below runs.
            If mCONS.Item("DVIG").Capturado Then
                mCONS.Item("DVIG").Total = mCONS.Item("DVIG").Cap1

            Else

                ' Example: DiasTrabajados 15 with DVAC 3, DIASC 0 and DPXP 1 gives DVIG = 15 - 4 =
                ' 11.
                mDiasTotales = mCONS("DVAC").Total + mCONS("DIASC").Total + mCONS("DPXP").Total
                mDiasBaja = mCONS("DIASF").Total + mCONS("DIASO").Total + mCONS("DIASP").Total + mCONS("DIASR").Total + mCONS("DIASS").Total

                mCONS.Item("DVIG").Total = mCON.DiasTrabajados - mDiasTotales
                ' Only when vigencia payment is off, and only for categories starting with "Q": if
                ' the five absence concepts add up to more than the worker's days, DVIG is reset
                ' to the full DiasTrabajados instead of the reduced value.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(mPER.Categoria, 1, 1) = "Q" And mDiasBaja > mCON.DiasTrabajados Then mCONS.Item("DVIG").Total = mCON.DiasTrabajados
                End If

                ' A negative result, such as 15 days against 17 subtracted days, is floored at 0
                ' so no later concept is fed negative days.
                If mCONS.Item("DVIG").Total < 0 Then mCONS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mCON.Clave.Trim & "): " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' SEPD receives one sixth of the nominal days in Cap1 and one sixth of the vigencia days in
    ''' Total, and DAUS is rewritten here as well. The method must run after DNOM and DVIG are set.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                As Object
        '=============================================
        'Septimo Dia
        '=============================================

        Dim mCON As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCONS As CLS_COLLECTION_CONCEPTOS
        Dim mDiasTrabajados As New Integer
        Dim mDiasFaltas As Object
        Dim I As Integer = 0

        Try
            mCON = mTRABAJADOR
            mPER = mPERIODO
            mCONS = mCONCEPTOS
            '
            If gPARAMS02.PagoVigencia = "NO" Then
                mDiasFaltas = mCONS("DNOM").Total / 6
            Else
                mDiasFaltas = mCONS("DVIG").Total / 6
            End If
            '
            mCONS("SEPD").Cap1 = mCONS("DNOM").Total / 6
            ' Example: DVIG 12 gives SEPD.Total = 2, and DNOM 15 gives Cap1 = 2.5. The results are
            ' fractional Doubles and are not rounded.
            mCONS("SEPD").Total = mCONS("DVIG").Total / 6
            '
            If mPER.Dias = 7 Then
                ' A seven-day period zeroes both SEPD values, so seventh-day pay comes only from
                ' the other period lengths.
                mCONS("SEPD").Cap1 = 0
                mCONS("SEPD").Total = 0
            End If

            '
            If gPARAMS02.PagoVigencia = "NO" Then
                ' With vigencia payment off, DAUS becomes the sum of eight absence totals,
                ' including DINCAP. This overwrites any DAUS value set by c_DAUS_DiasAusentismos
                ' if that method ran earlier; whichever of the two runs later decides DAUS.
                mCONS("DAUS").Total = mCONS("DIASF").Total + mCONS("DINCAP").Total + _
                                      mCONS("DIASM").Total + mCONS("DIAST").Total + _
                                      mCONS("DIASO").Total + mCONS("DIASP").Total + _
                                      mCONS("DIASR").Total + mCONS("DIASS").Total
            Else
                ' With vigencia payment on, DAUS is set to a fixed 7 whatever absences were
                ' recorded.
                mCONS("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mCON.Clave.Trim & "): " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' DAUS.Total is set either from the captured value or from the worker's DiasAusentismo. The
    ''' mANUALES, mSALDOS and mTIEMPoEXTRA parameters are accepted but not read.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '=======================================================================
        'DIAS_AUSENTISMO - DIAS DE PAGO SEPTIMO DIA
        '=======================================================================
        Try
            Dim mCON As CLS_TRABAJADORc
            Dim mCONS As CLS_COLLECTION_CONCEPTOS

            mCON = mTRABAJADOR
            mCONS = mCONCEPTOS


            ' The captured value is used when Cap1 is nonzero or the Capturado flag is set, so a
            ' capture of 0 still counts when the flag is on. The same test appears in
            ' c_DINCAP_DiasIncapacidad.
            If mCONS("DAUS").Cap1 <> 0 Or mCONS("DAUS").Capturado Then
                mCONS("DAUS").Total = mCONS("DAUS").Cap1
            Else
                mCONS("DAUS").Total = mCON.DiasAusentismo
            End If

        Catch ex As Exception

            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' DPE counts the worker's absence records of type PE that fall inside the period. Each
    ''' matching row counts as one day.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '==============================================================================================
        ' D E F I N I C I O N   ( DIAS_PERMISO_ESPECIAL ) D I S E E M P E Ñ O
        '==============================================================================================
        '

        Try
            Dim CON As CLS_TRABAJADORc
            Dim CONS As CLS_COLLECTION_CONCEPTOS
            Dim PER As CLS_PERIODO
            Dim TABLA As DataTable
            Dim ROWSAtraso() As DataRow
            Dim mFILTRO As String
            Dim DIASAtraso As Integer
            CON = mTRABAJADOR
            CONS = mCONCEPTOS
            PER = mPERIODO

            TABLA = CON.GetAusentismos
            If Not TABLA Is Nothing Then
                ' Both period bounds are inclusive. Dates go into the DataTable filter as
                ' #MM/dd/yyyy# literals, the month-first form that DataTable expressions parse.
                mFILTRO = "(fecha_ausentismo>=#" & Format(PER.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PER.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                ROWSAtraso = TABLA.Select(mFILTRO)

                ' A missing absences table skips this block, leaving DIASAtraso at its default 0,
                ' so DPE is written as 0.
                DIASAtraso = ROWSAtraso.Length
            End If
            CONS("DPE").Total = DIASAtraso
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DDESC.Total is copied straight from the worker's DiasDescanso, with no capture override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                 As Object

        '=============================================
        ' D E F I N I C I O N   ( DIAS_DESCANSO_ )
        '=============================================

        Dim CON As CLS_TRABAJADORc
        Dim CONS As CLS_COLLECTION_CONCEPTOS

        Try
            CON = mTRABAJADOR
            CONS = mCONCEPTOS
            CONS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' DINCAP.Total takes the captured value when Cap1 is nonzero or Capturado is set; otherwise it
    ''' takes the worker's DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '==============================================================================================
        ' D E F I N I C I O N   ( DIAS_INCAPACIDAD DE TRABAJADOR ) D I S E E M P E Ñ O
        '==============================================================================================

        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            If CON("DINCAP").Cap1 <> 0 Or CON("DINCAP").Capturado Then
                CON("DINCAP").Total = CON("DINCAP").Cap1
            Else
                CON("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try


    End Function
#Region "PROVISIONES EXCEL"
    ''' <summary>
    ''' The employer social-security provision is built from several branch amounts, each equal to a
    ''' salary base times a day count times a percentage rate. The result is stored in PROIV, PROCV
    ''' and PIMSP. DAUS and DINCAP must be final before this runs.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                           As Object
        '=============================================================================
        'PROVISION POR  IMSS
        '=============================================================================
        'MODIFICADO 11 DE MARZO 2013

        Try

            Dim CON As CLS_PERIODO
            Dim CONS As CLS_COLLECTION_CONCEPTOS
            Dim CT As CLS_TRABAJADORc
            Dim rows() As DataRow
            Dim mROW As DataRow
            Dim mSALARIO_MINIMO As Double
            Dim mLIMITE_SMMLV As Double
            Dim mLIMITE_SMMLV3 As Double

            Dim mTASA_EGM_FIJA As Double
            Dim mTASA_EGM_EXCE As Double
            Dim mTASA_EGM_PES As Double

            Dim mTASA_IV As Double
            Dim mTASA_IV_ST As Double
            Dim mTASA_GUAR As Double
            Dim mTASA_RCV As Double
            Dim mTASA_RETIRO As Double
            Dim mTASA_CENSANTIA As Double
            Dim mTASA_APINF As Double
            Dim mRIESGO_TRABAJO As Double
            Dim mAPORTACION_IV As Double
            Dim mAPORTACION_CV As Double

            CON = mPERIODO
            CONS = mCONCEPTOS
            CT = mTRABAJADOR
            ' The concept's AplicaUma flag picks the daily UMA or the minimum wage as the base.
            ' That base sets both caps below and the fixed quota.
            mSALARIO_MINIMO = IIf(CONS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Example: a base of 100 gives an upper cap of 2500 and an excess threshold of 300.
            mLIMITE_SMMLV = mSALARIO_MINIMO * 25
            mLIMITE_SMMLV3 = mSALARIO_MINIMO * 3
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(CON.FechaInicial), Month(CON.FechaInicial))
            Dim DiasPeriodos As Integer = 0
            ' The newest rate row with FECHA at or before the current clock time is used, not a
            ' row matched to the period dates. If no row exists, every rate stays 0 and so does
            ' every amount.
            rows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If rows.Length > 0 Then
                mROW = rows(0)
                mTASA_EGM_FIJA = mROW("cfp")
                mTASA_EGM_EXCE = mROW("cpp")
                mTASA_EGM_PES = mROW("pdp")
                mTASA_RCV = mROW("crpp")
                mTASA_IV = mROW("ivp")
                mTASA_GUAR = mROW("guard")
                mTASA_IV_ST = mROW("ivst")
                ' The retiro, cvp and APINF columns may be DBNull, in which case their rates fall
                ' back to 0.
                mTASA_RETIRO = IIf(IsDBNull(mROW("retiro")) = False, mROW("retiro"), 0)
                mTASA_CENSANTIA = IIf(IsDBNull(mROW("cvp")) = False, mROW("cvp"), 0)
                mTASA_APINF = IIf(IsDBNull(mROW("APINF")) = False, mROW("APINF"), 0)
            End If
            ' When DAUS holds the sum built in c_SEPD_SeptimoDia, which already includes DINCAP,
            ' subtracting DINCAP leaves only the non-incapacity days. This keeps incapacity from
            ' being subtracted twice in the combined day counts below. Fractional totals are
            ' rounded when stored in these Integers.
            Dim DiasAUsentismos As Integer = CONS("DAUS").Total - CONS("DINCAP").Total
            Dim DiasIncapacidad As Integer = CONS("DINCAP").Total

            '
            'TABLA DE RIEGSOS
            '

            rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' The work-risk percentage comes from the first employer-registry row for this
            ' worker's key. If the worker has no row, the risk amount is 0.
            If rows.Length > 0 Then
                mROW = rows(0)
                mRIESGO_TRABAJO = mROW("RIESGO_TRABAJO")
            Else
                mRIESGO_TRABAJO = 0
            End If

            ' From here on, the mTASA_* variables are overwritten with money amounts rather than
            ' rates. Example: base 100, 15 period days, 2 incapacity days and a rate of 10 give
            ' 100 × 13 × 0.10 = 130.
            mTASA_EGM_FIJA = mSALARIO_MINIMO * (CON.Dias + DiasPeriodos - DiasIncapacidad) * (mTASA_EGM_FIJA / 100)

            ' Only the part of the integrated salary above three times the base is charged.
            ' Example: 400 against a threshold of 300 charges 100 per day; at or below the
            ' threshold, the charge is 0.
            If mTRABAJADOR.SueldoIntegrado > mLIMITE_SMMLV3 Then
                mTASA_EGM_EXCE = (mTRABAJADOR.SueldoIntegrado - mLIMITE_SMMLV3) * (CON.Dias + DiasPeriodos - DiasIncapacidad) * (mTASA_EGM_EXCE / 100)
            Else
                mTASA_EGM_EXCE = 0
            End If

            mTASA_EGM_PES = mTRABAJADOR.SueldoIntegrado * (CON.Dias + DiasPeriodos - DiasIncapacidad) * (mTASA_EGM_PES / 100)
            mTASA_RCV = mTRABAJADOR.SueldoIntegrado * (CON.Dias + DiasPeriodos - DiasIncapacidad) * (mTASA_RCV / 100)

            ' The risk, IV, guardería and cesantía amounts subtract both incapacity and other
            ' absence days. The fixed quota, excess, pesos and RCV amounts subtract only
            ' incapacity days.
            mRIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (CON.Dias + DiasPeriodos - (DiasIncapacidad + DiasAUsentismos)) * (mRIESGO_TRABAJO / 100)

            ' At or above 25 times the base, IV switches to the base times the ivst factor, in
            ' place of the worker's integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= mLIMITE_SMMLV Then
                mAPORTACION_IV = mSALARIO_MINIMO * mTASA_IV_ST * (CON.Dias - (DiasIncapacidad + DiasAUsentismos)) * (mTASA_IV / 100)
            Else
                mAPORTACION_IV = mTRABAJADOR.SueldoIntegrado * (CON.Dias + DiasPeriodos - (DiasIncapacidad + DiasAUsentismos)) * (mTASA_IV / 100)
            End If

            mTASA_GUAR = mTRABAJADOR.SueldoIntegrado * (CON.Dias + DiasPeriodos - (DiasIncapacidad + DiasAUsentismos)) * (mTASA_GUAR / 100)
            '
            'TASAS DE CENSANTIA RETIRO
            '
            If mTRABAJADOR.SueldoIntegrado >= mLIMITE_SMMLV Then
                ' The same 25-times cap switches the cesantía base, using the same ivst factor.
                mTASA_CENSANTIA = mSALARIO_MINIMO * mTASA_IV_ST * (CON.Dias + DiasPeriodos - (DiasIncapacidad + DiasAUsentismos)) * (mTASA_CENSANTIA / 100)
                mAPORTACION_CV = mSALARIO_MINIMO * mTASA_IV_ST * (CONS("DNOM").Total + CONS("DPEND").Total + DiasPeriodos) * (mTASA_APINF / 100)
            Else
                mTASA_CENSANTIA = mTRABAJADOR.SueldoIntegrado * (CON.Dias + DiasPeriodos - (DiasIncapacidad + DiasAUsentismos)) * (mTASA_CENSANTIA / 100)
                mAPORTACION_CV = mTRABAJADOR.SueldoIntegrado * (CONS("DNOM").Total + CONS("DPEND").Total + DiasPeriodos) * (mTASA_APINF / 100)
            End If

            ' PROIV and PROCV expose the IV and cesantía parts separately, and PIMSP holds the sum
            ' of eight parts.
            CONS("PROIV").Total = mAPORTACION_IV
            CONS("PROCV").Total = mTASA_CENSANTIA
            CONS("PIMSP").Total = mTASA_EGM_FIJA + mTASA_EGM_EXCE + mTASA_EGM_PES + mTASA_RCV + mRIESGO_TRABAJO + mAPORTACION_IV + mTASA_GUAR + mTASA_CENSANTIA

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' The INFONAVIT provision is 5% of integrated salary times the period days, plus the one-day
    ''' correction, minus DAUS.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '==============================================================================
        'PROVISION INFONAVIT
        '==============================================================================


        Try
            Dim CT As CLS_TRABAJADORc
            Dim CONS As CLS_COLLECTION_CONCEPTOS
            Dim CON As CLS_PERIODO

            Dim DiasMes As Integer

            CT = mTRABAJADOR
            CONS = mCONCEPTOS
            CON = mPERIODO
            DiasMes = DateTime.DaysInMonth(Year(CON.FechaInicial), Month(CON.FechaInicial))
            Dim CORRECCION As Integer
            CORRECCION = 0
            ' One extra day is added only when all five conditions hold: the period's start month
            ' has 31 days, the category starts with "Q", the period closes the month, the worker
            ' type starts with "C" and PagoConfianza is set. The same test is used in c_AGUI,
            ' c_PVAC and c_SAR.
            If DiasMes = 31 And Mid(CON.Categoria, 1, 1) = "Q" And CON.IsMesFin And Mid(CT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                CORRECCION = 1
            End If
            Dim DiasAUsentismos As Integer
            DiasAUsentismos = CONS("DAUS").Total
            ' Example: integrated salary 500, 15 days, correction 1 and DAUS 2 give 500 × 14 ×
            ' 0.05 = 350.
            CONS("PINFP").Total = CT.SueldoIntegrado * (CON.Dias + CORRECCION - DiasAUsentismos) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' The aguinaldo provision accrues the yearly aguinaldo days pro rata over DNOM plus DPEND at
    ''' the daily salary, with no month-end correction. The result is written to PROAG.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '=============================================================================
        'PROVISION AGUINALDO
        '=============================================================================

        Try
            Dim CONS As CLS_COLLECTION_CONCEPTOS
            Dim rows() As DataRow
            Dim Aguinaldo As Double
            Dim AntigUEDAD As Integer
            CONS = mCONCEPTOS
            ' Completed years plus one: a worker hired in December with a period ending the
            ' next January gets 0 + 1 = 1. The value must match an antiguedad row for the
            ' worker's type in dbTIPOSINTEGRACION; otherwise the provision is written as 0.
            AntigUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntigUEDAD & "'")
            If rows.Length > 0 Then
                Dim DiasAguinaldo As Integer = rows(0)("dias_aguinaldo")
                ' Example: 15 aguinaldo days, 15 paid days and a daily salary of 300 give 15/365 ×
                ' 15 × 300 ≈ 184.93.
                Aguinaldo = (DiasAguinaldo / 365 * (CONS("DNOM").Total + CONS("DPEND").Total) * mTRABAJADOR.SueldoDiario)
            End If
            CONS("PROAG").Total = Aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Uses the same aguinaldo accrual as c_PROAG_PROVISION_AGUINALDO_ but adds the month-end
    ''' correction day to the paid days. The result is written to AGUI instead of PROAG.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                        As Object
        '=============================================================================
        'PROVISION AGUINALDO
        '=============================================================================
        Try
            Dim mCONS As CLS_COLLECTION_CONCEPTOS
            Dim mCT As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim mROWS() As DataRow
            Dim mAGUINALDO As Double
            Dim mANTIGUEDAD As Integer

            mCONS = mCONCEPTOS
            mCT = mTRABAJADOR
            mPER = mPERIODO

            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim CORRECCION As Integer
            CORRECCION = 0

            If DiasMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mCT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                CORRECCION = 1
            End If

            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")

            If mROWS.Length > 0 Then
                Dim DiasAguinaldo As Integer = mROWS(0)("dias_aguinaldo")
                ' Example: with the correction day, 15/365 × (15 + 1) × 300 ≈ 197.26. When no
                ' seniority row matches, AGUI is written as 0.
                mAGUINALDO = (DiasAguinaldo / 365 * (mCONS("DNOM").Total + mCONS("DPEND").Total + CORRECCION) * mTRABAJADOR.SueldoDiario)
            End If

            mCONS("AGUI").Total = mAGUINALDO
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The vacation provision accrues the yearly vacation days for the worker's type and seniority
    ''' over DNOM plus DPEND, plus the correction day, at the daily salary. The result is written to
    ''' PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                            As Object

        '=============================================================================
        'PROVISION VACACIONES
        '=============================================================================
        Try
            Dim mCONS As CLS_COLLECTION_CONCEPTOS
            Dim mCT As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            Dim mROWS() As DataRow
            Dim mVACACIONES As Double
            Dim mANTIGUEDAD As Integer

            mCONS = mCONCEPTOS
            mCT = mTRABAJADOR
            mPER = mPERIODO

            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim CORRECCION As Integer
            CORRECCION = 0
            If DiasMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mCT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                CORRECCION = 1
            End If

            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If mROWS.Length > 0 Then
                Dim DiasVacaciones As Integer = mROWS(0)("dias_vacaciones")
                ' Example: 12 vacation days, 15 paid days, no correction and a daily salary of 300
                ' give 12/365 × 15 × 300 ≈ 147.95.
                mVACACIONES = (DiasVacaciones / 365 * (mCONS("DNOM").Total + mCONS("DPEND").Total + CORRECCION) * mTRABAJADOR.SueldoDiario)
            End If
            mCONS("PVAC").Total = mVACACIONES
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' The vacation premium provision is the vacation accrual without the correction day, scaled by
    ''' the row's porcentaje_prima. It is written to PROPV, or as 0 when no seniority row matches.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                            As Object
        '=============================================================================
        'PROVISION PRIMA VACACIONES = % DE PRIMA VACACIONAL X SUELDO DIARIO X %
        'PROVISION DE VACACIONES DEL PERIODO
        '=============================================================================

        Try
            Dim CONS As CLS_COLLECTION_CONCEPTOS
            Dim rows() As DataRow
            Dim DiasVacaciones As Integer
            Dim PrimaVAcaciones As Double
            Dim AntigUEDAD As Integer
            CONS = mCONCEPTOS
            AntigUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntigUEDAD & "'")
            If rows.Length > 0 Then
                DiasVacaciones = rows(0)("dias_vacaciones")
                Dim PorcentajePrima As Double = rows(0)("porcentaje_prima")
                ' Example: an accrual of 147.95 with a 25 percent premium gives ≈ 36.99.
                PrimaVAcaciones = (DiasVacaciones / 365 * (CONS("DNOM").Total + CONS("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (PorcentajePrima / 100)
            End If
            CONS("PROPV").Total = PrimaVAcaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' The SAR provision is 2% of integrated salary times the period days, plus the correction day,
    ''' minus DAUS.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                          As Object
        '=============================================================================
        'PROVISION SAR
        '=============================================================================


        Try
            Dim CONS As CLS_COLLECTION_CONCEPTOS
            'Trabajador
            Dim CT As CLS_TRABAJADORc
            'Periodo
            Dim CON As CLS_PERIODO
            '
            Dim mSAR As Double


            CONS = mCONCEPTOS
            CT = mTRABAJADOR
            CON = mPERIODO

            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(CON.FechaInicial), Month(CON.FechaInicial))
            Dim CORRECCION As Integer
            CORRECCION = 0
            If DiasMes = 31 And Mid(CON.Categoria, 1, 1) = "Q" And CON.IsMesFin And Mid(CT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                CORRECCION = 1
            End If
            Dim DiasAusentismos As Integer
            DiasAusentismos = CONS("DAUS").Total
            ' Example: 500 × (15 + 1 - 2) × 0.02 = 140.
            mSAR = mTRABAJADOR.SueldoIntegrado * (CON.Dias + CORRECCION - DiasAusentismos) * 0.02

            CONS("SAR").Total = mSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try


    End Function
#End Region

    ''' <summary>
    ''' A fixed sports allowance of 210 is set only for active workers of type SAB in company 003,
    ''' branch 043. For everyone else, AYDE.Total is left as it was, not reset to 0.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                           As Object
        '==========================================
        '   AYUDA DE DEPORTE PARA CIERTA SUCURSAL
        '==========================================

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim PER As CLS_PERIODO
            Dim TRAB As CLS_TRABAJADORc
            Dim CANTIDAD As Double

            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR
            TRAB = mTRAB

            ' Exit Try leaves the block at the first failed test, so the company and branch check
            ' is reached only for active SAB workers.
            If Not TRAB.Activo Then Exit Try
            If Not TRAB.TipoTrabajador.Trim = "SAB" Then Exit Try
            If TRAB.ClaveCompania.Trim = "003" And TRAB.ClaveSucursal.Trim = "043" Then
                mCON("AYDE").Total = 210
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PERC and NOGR are rebuilt from every concept in the collection. The method must run after
    ''' all perception concepts hold this period's totals, because it reads whatever Total each one
    ''' has at that moment.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                    As Object
        '============================================================================
        'TOTALIZA LOS IMPORETS PARA REALIZAR COMPARACIONES CON PERIODOS ANTERIORES
        '============================================================================

        Dim CONCEPTO As CLS_CONCEPTO
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim AGUINALDO As Double
        Dim mGRAV As Double

        Try
            ' Both totals are zeroed first so that repeated runs in the same period do not keep
            ' adding to the previous sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += CONCEPTO.Total
                End If
                ' The NOGR test is separate from the PERC test and ignores Totaliza, so a
                ' perception of class AJUSTE that also totalizes is added to both sums.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += CONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
