' Computes payroll concept totals for one worker and one pay period by reading and writing entries
' of a shared concepts collection keyed by short codes. The functions depend on one another
' through that collection: c_DVIG_DiasTrabajados reads DVAC, and c_SEPD_SeptimoDia and
' c_DAUS_DiasAusentismos both write DAUS, which the IMSS and INFONAVIT provisions then read.
' Because of this, call order decides which values each step sees. Rates and day counts come from
' the global tables gPARAMS02, dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. Each function
' catches its own exceptions and shows a message box, so totals written before the failure remain
' in place. None of them assigns a return value.
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CONSOFT
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL

    Implements I_FORMULARIO
#Region " Reporte "

    '---------------------------------------------------------------------------
    '        FORMULAS DE INTEGRACION FIJA Y VARIABLE 

#Region " PROVISION SOCIAL "
    ''' <summary>
    ''' Splits concept 49 into an exempt part and a taxed part. The exempt part is capped at the
    ''' minimum daily salary times the paid days. It updates the running totals EXEN and PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
 ByVal mPERIODO As CLS_PERIODO,
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Counts paid days as the DNOM total plus the DPEND total. The exemption cap below
            ' grows with this count.
            Dim mDAUS As Integer = mCON("DNOM").Total + mCON("DPEND").Total
            Dim mEXENTO As Double
            Dim mSMDF As Double = GetSalarioMinimo_(mTRAB, mPER)

            Dim mTOPE As Double = mSMDF * mDAUS

            ' Truncates the cap toward zero. For example, a daily salary of 172.87 over 15 days
            ' gives 2593.05, and the cap becomes 2593.
            mTOPE = Convert.ToDouble(Decimal.Truncate(mTOPE))

            ' Adds each configured concept's total onto whatever 49 already holds on entry. The
            ' result therefore depends on 49's value before this call.
            For Each concepto As Object In gPARAMS02.ConceptosPrevisionSocial
                mCON("49").Total = mCON("49").Total + mCON(concepto).Total
            Next

            ' Takes the lesser of the accumulated 49 total and the cap. With 49 = 3000 and a cap
            ' of 2593, the exempt part is 2593 and 407 goes to PGR1.
            mEXENTO = IIf(mCON("49").Total <= mTOPE, mCON("49").Total, mTOPE)

            mCON("EX49").Total = mEXENTO
            ' EXEN and PGR1 are added to rather than assigned, so they keep amounts from other
            ' concepts computed earlier.
            mCON("EXEN").Total = mCON("EXEN").Total + mCON("EX49").Total
            mCON("PGR1").Total = mCON("PGR1").Total + (mCON("49").Total - mCON("EX49").Total)

            mCON("49").Exento = mEXENTO
            mCON("49").Gravado = mCON("49").Total - mCON("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " DIAS "
    ''' <summary>
    ''' Sets the vacation days DVAC. When DVAC is captured, only a nonzero Cap1 replaces the total,
    ''' so a captured zero leaves DVAC as it was. Otherwise the worker's vacation days are used, but
    ''' only when they are positive.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mDIAS As Integer = 0

            If mCON("DVAC").Capturado Then
                If mCON("DVAC").Cap1 <> 0 Then
                    mCON("DVAC").Total = mCON("DVAC").Cap1
                End If
            Else
                mDIAS = mTRAB.DiasVacaciones

                If mDIAS > 0 Then
                    mCON("DVAC").Total = mDIAS
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the worked days DVIG. A captured value is copied from Cap1 as is, with no limit.
    ''' Otherwise DVIG is the worker's worked days minus DVAC, DIASC and DPXP, then limited to no
    ''' less than zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDAUS As Double = 0
        Dim mDVIG As Double = 0
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCON("DVIG").Capturado Then
                mCON("DVIG").Total = mCON("DVIG").Cap1
            Else
                mDAUS = mCON("DVAC").Total + mCON("DIASC").Total + mCON("DPXP").Total
                ' Sums five absence concepts. This sum is used only to decide the 15-day rule
                ' below, not to reduce DVIG.
                mDVIG = mCON("DIASF").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total
                mCON("DVIG").Total = mTRAB.DiasTrabajados - mDAUS

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' When PagoVigencia is "NO", the category starts with Q and those absences
                    ' reach 15, DVIG is set to 15. This replaces the subtraction result. For
                    ' example, 16 worked days minus 2 vacation days gives 14, which becomes 15
                    ' under this rule.
                    If Mid(mPER.Categoria, 1, 1) = "Q" And mDVIG >= 15 Then
                        mCON("DVIG").Total = 15
                    End If
                End If

                If mCON("DVIG").Total < 0 Then
                    mCON("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the seventh-day concept SEPD and then overwrites DAUS. A later call to
    ''' c_DAUS_DiasAusentismos would replace this DAUS, and the provisions read whichever value was
    ''' written last.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDVIG As Integer
        Dim mDAUS As Integer
        Dim mSEPD As Object

        Dim mDiasFaltas As Integer = 0


        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                mSEPD = mCON("DNOM").Total / 6
            Else
                mSEPD = mCON("DVIG").Total / 6
            End If

            ' Cap1 keeps DNOM/6 and Total keeps DVIG/6. For example, 12 worked days give a SEPD
            ' total of 2.
            mCON("SEPD").Cap1 = mCON("DNOM").Total / 6
            mCON("SEPD").Total = mCON("DVIG").Total / 6

            ' Seven-day periods carry no seventh-day amount, so both values are reset to zero.
            If mPER.Dias = 7 Then
                mCON("SEPD").Cap1 = 0
                mCON("SEPD").Total = 0
            End If

            ' When PagoVigencia is "NO", DAUS is the sum of eight absence concepts, with DINCAP
            ' among them. In every other case DAUS is fixed at 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                mCON("DAUS").Total = mCON("DIASF").Total + mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total
            Else
                mCON("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap1 or the captured flag makes Cap1 the DAUS total, even when that means a
    ''' captured zero. Otherwise DAUS comes from the worker's absence days.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("DAUS").Cap1 <> 0 Or mCON("DAUS").Capturado Then

                mCON("DAUS").Total = mCON("DAUS").Cap1
            Else

                mCON("DAUS").Total = mTRAB.DiasAusentismo

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mAUS As DataTable = mTRAB.GetAusentismos

            Dim mFILTRO As String
            Dim mROWS() As DataRow

            Dim mDIAS As Integer


            If mAUS IsNot Nothing Then
                ' Wraps the dates in # delimiters so the DataTable filter expression reads them as
                ' date literals in month/day/year order.
                mFILTRO = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#) AND " &
                          "(fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) AND " &
                          "(tipo_ausentismo IN ('PE'))"
                mROWS = mAUS.Select(mFILTRO)

                mDIAS = mROWS.Length
            End If

            mCON("DPE").Total = mDIAS
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC without any adjustment.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCON("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same capture rule as DAUS. A nonzero Cap1 or the captured flag wins; otherwise
    ''' the worker's incapacity days are used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("DINCAP").Cap1 <> 0 Or mCON("DINCAP").Capturado Then

                mCON("DINCAP").Total = mCON("DINCAP").Cap1
            Else


                mCON("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function


#End Region

#Region " CONCEPTOS DE PROVISION "


#Region " CONCEPTOS DE APOYO PATRONAL "

    ''' <summary>
    ''' Builds the employer IMSS provision PIMSP as the sum of eight parts. Each part is a daily
    ''' base times a day count times a percentage rate. It also stores two of those parts on their
    ''' own, as PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim mCV_PAT As Double
            Dim mINVR_SVIG As Double
            Dim mROWSPAT() As DataRow
            Dim mCAPAT_PROV As Double

            Dim mFACTOR_CF As Double
            Dim mFACTOR_CEP As Double
            Dim mAPINF As Double
            Dim mFACTOR_PDP As Double
            Dim mFACTOR_CREP As Double
            Dim mIMSS_PAT As Double
            Dim mCESANTIA_VEJEZ As Double
            Dim mGUARDERIA As Double
            Dim mDIAS_INCAPACIDAD_IMSS As Integer
            Dim mDIAS_AUSENTISMO As Integer
            Dim mIVST As Double

            Dim mCEO_PROV As Double
            Dim mGUARDERIA_PROV As Double
            Dim mCVTAB_PROV As Double
            Dim mRTFON_PROV As Double
            Dim mPROV_INV_VEJ_PAT_IVST As Double
            Dim mGUARDERIA_PROV_IMSS_PAT As Double
            Dim mPROV_CV_PAT As Double
            Dim mFACTOR_APINF As Double

            ' Takes the base from gPARAMS02.SalarioMinimoDf. Three times that base is the
            ' threshold above which the excess quota applies. Twenty-five times it is the
            ' threshold at which the contribution base switches to a fixed amount.
            Dim mUMA As Double = gPARAMS02.SalarioMinimoDf
            Dim mLIMITE_INF_TOTAL As Double = mUMA * 25
            Dim mLIMITE_SUP As Double = mUMA * 3
            Dim mROWS_PORC_IMSS() As DataRow

            ' Rates come from the newest dbPORCIMSS row dated at or before the period's start, so
            ' recalculating an old period uses that period's rates. With no row, every rate stays
            ' 0.
            Dim mDIAS_MES As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            ' mDIAS_ADIC stays 0 throughout this method, so every day count below reduces to the
            ' period days minus absences.
            Dim mDIAS_ADIC As Integer = 0

            mROWS_PORC_IMSS = dbPORCIMSS.Select("FECHA<=#" & mPER.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If mROWS_PORC_IMSS.Length > 0 Then
                With mROWS_PORC_IMSS(0)
                    mFACTOR_CF = .Item("cfp")
                    mFACTOR_CEP = .Item("cpp")
                    mFACTOR_PDP = .Item("pdp")
                    mFACTOR_CREP = .Item("crpp")
                    mINVR_SVIG = .Item("ivp")
                    mGUARDERIA = .Item("guard")
                    mIVST = .Item("ivst")
                    ' Only retiro, cvp and APINF are checked for DBNull and default to 0. The
                    ' other columns are assigned directly from the row.
                    mCESANTIA_VEJEZ = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                    mCV_PAT = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                    mAPINF = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)

                End With
            End If
            '////////////////////////////////////////////////////////////////////////////////////////
            mDIAS_INCAPACIDAD_IMSS = mCON("DAUS").Total - mCON("DINCAP").Total
            ' mDIAS_INCAPACIDAD_IMSS holds DAUS minus DINCAP, and mDIAS_AUSENTISMO holds DINCAP,
            ' so together they add up to DAUS. With DAUS 3 and DINCAP 1 they hold 2 and 1. Terms
            ' that subtract only mDIAS_AUSENTISMO remove 1 day, while terms that subtract both
            ' remove all 3.
            mDIAS_AUSENTISMO = mCON("DINCAP").Total



            ' Reads the work-risk rate from the first employer-registration row for this worker's
            ' key. With no row the rate is 0, so the risk-fund part becomes zero.
            mROWSPAT = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If mROWSPAT.Length > 0 Then
                With mROWSPAT(0)
                    mIMSS_PAT = .Item("RIESGO_TRABAJO")
                End With
            Else
                mIMSS_PAT = 0


            End If


            'PATRON
            mCAPAT_PROV = mUMA * (mPER.Dias + mDIAS_ADIC - mDIAS_AUSENTISMO) * (mFACTOR_CF / 100)              'cuota fija de enfermedades y maternidad

            ' Applies only to the part of the integrated salary above three times the base. With a
            ' base of 100, a salary of 400, 15 days and no incapacity, the amount is 100 × 15 ×
            ' rate / 100.
            If mTRABAJADOR.SueldoIntegrado > mLIMITE_SUP Then

                mCEO_PROV = (mTRABAJADOR.SueldoIntegrado - mLIMITE_SUP) * (mPER.Dias + mDIAS_ADIC - mDIAS_AUSENTISMO) * (mFACTOR_CEP / 100)
            Else
                mCEO_PROV = 0
            End If

            ' Uses the pdp rate on the full integrated salary and subtracts only the incapacity
            ' days.
            mGUARDERIA_PROV = (mTRABAJADOR.SueldoIntegrado) * (mPER.Dias + mDIAS_ADIC - mDIAS_AUSENTISMO) * (mFACTOR_PDP / 100)

            mCVTAB_PROV = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDIAS_ADIC - mDIAS_AUSENTISMO) * (mFACTOR_CREP / 100)
            ' The risk-fund part subtracts all DAUS days, unlike the three parts above it.
            mRTFON_PROV = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDIAS_ADIC - (mDIAS_AUSENTISMO + mDIAS_INCAPACIDAD_IMSS)) * (mIMSS_PAT / 100)
            ' At or above 25 times the base, the daily base becomes the base times ivst instead of
            ' the salary. With a base of 100 the threshold is 2500, so a salary of 3000 is
            ' computed on 100 × ivst.
            If mTRABAJADOR.SueldoIntegrado >= mLIMITE_INF_TOTAL Then
                mPROV_INV_VEJ_PAT_IVST = mUMA * mIVST * (mPER.Dias - (mDIAS_AUSENTISMO + mDIAS_INCAPACIDAD_IMSS)) * (mINVR_SVIG / 100)
            Else
                mPROV_INV_VEJ_PAT_IVST = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDIAS_ADIC - (mDIAS_AUSENTISMO + mDIAS_INCAPACIDAD_IMSS)) * (mINVR_SVIG / 100)
            End If

            mGUARDERIA_PROV_IMSS_PAT = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDIAS_ADIC - (mDIAS_AUSENTISMO + mDIAS_INCAPACIDAD_IMSS)) * (mGUARDERIA / 100)

            ' The same 25-times threshold switches both the CV part and the APINF amount. APINF
            ' counts DNOM plus DPEND days instead of period days minus absences.
            If mTRABAJADOR.SueldoIntegrado >= mLIMITE_INF_TOTAL Then
                mPROV_CV_PAT = mUMA * mIVST * (mPER.Dias + mDIAS_ADIC - (mDIAS_AUSENTISMO + mDIAS_INCAPACIDAD_IMSS)) * (mCV_PAT / 100)
                mFACTOR_APINF = mUMA * mIVST * (mCON("DNOM").Total + mCON("DPEND").Total + mDIAS_ADIC) * (mAPINF / 100)
            Else
                mPROV_CV_PAT = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDIAS_ADIC - (mDIAS_AUSENTISMO + mDIAS_INCAPACIDAD_IMSS)) * (mCV_PAT / 100)
                mFACTOR_APINF = mTRABAJADOR.SueldoIntegrado * (mCON("DNOM").Total + mCON("DPEND").Total + mDIAS_ADIC) * (mAPINF / 100)
            End If

            ' PROIV and PROCV are also part of the PIMSP sum below, so they must not be added to
            ' it again.
            mCON("PROIV").Total = mPROV_INV_VEJ_PAT_IVST
            mCON("PROCV").Total = mPROV_CV_PAT

            mCON("PIMSP").Total = mCAPAT_PROV +
                                     mCEO_PROV +
                                     mGUARDERIA_PROV +
                                     mCVTAB_PROV +
                                     mRTFON_PROV +
                                     mPROV_INV_VEJ_PAT_IVST +
                                     mGUARDERIA_PROV_IMSS_PAT +
                                     mPROV_CV_PAT

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the INFONAVIT provision as the integrated salary times net days times 0.05. It
    ''' reads the DAUS value left by an earlier step.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDIAS_MES As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim mDIAS_ADICIONALES As Integer = 0
            Dim mDAUS As Integer

            ' Adds one day only when all five conditions hold: a 31-day month, a Q category, the
            ' period closes the month, the worker type starts with C, and PagoConfianza is set. VB
            ' And evaluates every operand, so TipoTrabajador must not be Nothing.
            If mDIAS_MES = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mDIAS_ADICIONALES = 1
            End If

            mDAUS = mCON("DAUS").Total

            ' With a salary of 500, 15 period days, 1 extra day and DAUS 2, the provision is 500 ×
            ' 14 × 0.05 = 350.
            mCON("PINFP").Total = mTRAB.SueldoIntegrado * (mPER.Dias + mDIAS_ADICIONALES - mDAUS) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CONCEPTOS PROVISIONALES "
    ''' <summary>
    ''' Accrues the year-end bonus PROAG in proportion to the days paid. When no integration row
    ''' matches, the total is set to 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mANTIGUEDAD As Integer
            Dim mDIAS_AGUINALDO As Integer
            Dim mPROV_AGUI As Double
            Dim mROWS() As DataRow


            ' Completed years plus one. A worker hired in December gets 1 in a period ending the
            ' next January.
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Finds the row by worker type and seniority year. The seniority is compared as a
            ' quoted text value.
            mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If mROWS.Length > 0 Then
                mDIAS_AGUINALDO = mROWS(0).Item("dias_aguinaldo")
                ' With 15 bonus days, 15 paid days and a daily salary of 300, the accrual is
                ' 15/365 × 15 × 300 ≈ 184.93.
                mPROV_AGUI = (mDIAS_AGUINALDO / 365) * (mCON("DNOM").Total + mCON("DPEND").Total) * (mTRABAJADOR.SueldoDiario)
            End If

            mCON("PROAG").Total = mPROV_AGUI

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the same accrual as c_PROAG_PROVISION_AGUINALDO_, but adds the possible extra day
    ''' and stores the result in AGUI instead of PROAG.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim mANTIGUEDAD As Integer
            Dim mDIAS_AGUINALDO As Integer
            Dim mPROV_AGUI As Double
            Dim mROWS() As DataRow

            Dim mDIAS_MES As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim mDIAS_ADICIONALES As Integer = 0

            ' Uses the same five-condition extra-day rule as the INFONAVIT provision.
            If mDIAS_MES = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mDIAS_ADICIONALES = 1
            End If


            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")

            If mROWS.Length > 0 Then
                mDIAS_AGUINALDO = mROWS(0).Item("dias_aguinaldo")
                ' With the extra day, 15 bonus days, 16 days and a daily salary of 300 give 15/365
                ' × 16 × 300 ≈ 197.26.
                mPROV_AGUI = (mDIAS_AGUINALDO / 365) * (mCON("DNOM").Total + mCON("DPEND").Total + mDIAS_ADICIONALES) * (mTRABAJADOR.SueldoDiario)
            End If

            mCON("AGUI").Total = mPROV_AGUI

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues vacation pay PVAC from the dias_vacaciones column, including the same possible extra
    ''' day. When no row matches, it stores 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mANTIGUEDAD As Integer
            Dim mDIAS_VACACIONES As Integer
            Dim mPROV_VACA As Double
            Dim mROWS() As DataRow
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim mDIAS_MES As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim mDIAS_ADICIONALES As Integer = 0

            If mDIAS_MES = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mDIAS_ADICIONALES = 1
            End If

            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If mROWS.Length > 0 Then
                mDIAS_VACACIONES = mROWS(0).Item("dias_vacaciones")
                ' Divides vacation days by 365 to get a daily share, then multiplies by the paid
                ' days and the daily salary.
                mPROV_VACA = (mDIAS_VACACIONES / 365) * (mCON("DNOM").Total + mCON("DPEND").Total + mDIAS_ADICIONALES) * (mTRABAJADOR.SueldoDiario)
            End If

            mCON("PVAC").Total = mPROV_VACA

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the vacation premium PROPV as the vacation accrual times porcentaje_prima/100.
    ''' Unlike PVAC, it adds no extra day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mANTIGUEDAD As Integer
            Dim mDIAS_VACACIONES As Integer
            Dim mPORC_PRIMA As Double
            Dim mPROV_VACA As Double
            Dim mROWS() As DataRow

            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            '////////////////////////////////////////////////////////////////////////////////////////////////////
            mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If mROWS.Length > 0 Then
                mDIAS_VACACIONES = mROWS(0).Item("dias_vacaciones")
                mPORC_PRIMA = mROWS(0).Item("porcentaje_prima")
                ' With 12 vacation days, 15 paid days, a daily salary of 300 and a 25 percent
                ' premium, the result is 12/365 × 15 × 300 × 0.25 ≈ 36.99.
                mPROV_VACA = (mDIAS_VACACIONES / 365) * (mCON("DNOM").Total + mCON("DPEND").Total) * (mTRABAJADOR.SueldoDiario) * (mPORC_PRIMA / 100)
            End If

            mCON("PROPV").Total = mPROV_VACA

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region


#End Region

End Class
