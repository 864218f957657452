' Computes payroll provisions and totals for one worker and period, and writes each result into a
' named entry of the concepts collection. The provision functions read day counts (DAUS, DINCAP,
' DNOM, SEPD, DPEND), salaries and rate rows from shared tables and parameters. The totalling
' functions then sum entries by type. The net-pay split reads PERC and DEDU, so
' c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must run before c_CHEQ_NOMINA_ELECTRONICA2_. Each
' function catches any exception and shows it in a message box instead of passing it on, so a
' failed step leaves its target totals as they were.
Imports LORVAVEX.ESPIRIT.CALCULO.SQL


Partial Public Class CLS_NASAF : Implements I_FORMULARIO

#Region "PROVISION DEFAULT"
  ''' <summary>
  ''' Builds the IMSS-style provision from eight parts and stores them in PIMSP. Two of those parts
  ''' are also stored on their own in PROIV and PROCV.
  ''' </summary>
  Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mPeriodo_ As CLS_PERIODO = mPERIODO
      Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mTrabajador_ As CLS_TRABAJADORc = mTRABAJADOR

      ' Base daily amount chosen by the concept's AplicaUma flag. IIf evaluates both parameter
      ' reads whichever branch is taken.
      Dim mSBC As Double = IIf(mConceptos_("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
      Dim mTent As Double = mSBC * 25.0
      ' Three times the base is the threshold above which the excess part mSE applies.
      Dim mTexc As Double = mSBC * 3.0

      Dim mCP As Double
      Dim mSBCp As Double
      Dim mPD As Double
      Dim mCRP As Double
      Dim mRT As Double
      Dim mEEY As Double
      Dim mSB As Double
      Dim mGPM As Double
      Dim mMemp As Double
      Dim mRET As Double
      Dim mIVP As Double
      Dim mAPINF As Double

      Dim mSD As Double
      Dim mSE As Double
      Dim mSPS As Double
      Dim mSDA As Double
      Dim mSDPes As Double

      Dim mDTRAB As DataRow()
      Dim mDTRBJ As DataRow

      ' Periods whose category starts with "S" count one extra day in every day total below.
      Dim mQuincena As Integer = IIf(Mid(mPeriodo_.Categoria, 1, 1) = "S", 1, 0)
      Dim mAFIER As Integer = DateTime.DaysInMonth(Year(mPeriodo_.FechaInicial), Month(mPeriodo_.FechaInicial))
      ' vSiPer is 0 here, so adding it changes no day count.
      Dim vSiPer As Integer = 0
      ' The DESC sort makes row 0 the latest rate row dated no later than the period's start date.
      ' With no row, every rate stays 0 and all IMSS amounts come out 0.
      mDTRAB = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPeriodo_.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
      If mDTRAB.Length > 0 Then
        mDTRBJ = mDTRAB(0)
        mCP = mDTRBJ("cfp")
        mSBCp = mDTRBJ("cpp")
        mPD = mDTRBJ("pdp")
        mCRP = mDTRBJ("crpp")
        mEEY = mDTRBJ("ivp")
        mGPM = mDTRBJ("guard")
        mIVP = mDTRBJ("ivst")
        mRET = IIf(Not IsDBNull(mDTRBJ("retiro")), mDTRBJ("retiro"), 0)
        mMemp = IIf(Not IsDBNull(mDTRBJ("cvp")), mDTRBJ("cvp"), 0)
        mAPINF = IIf(Not IsDBNull(mDTRBJ("APINF")), mDTRBJ("APINF"), 0)
      End If
      ' Example: DAUS 3 and DINCAP 1 give mDiasInc 2 and mDiasAus 1. Any "mDiasAus + mDiasInc"
      ' term below therefore subtracts the full DAUS total.
      Dim mDiasInc As Integer = mConceptos_("DAUS").Total - mConceptos_("DINCAP").Total
      Dim mDiasAus As Integer = mConceptos_("DINCAP").Total

      ' The rate comes from the worker's first matching employer registry row. When there is no
      ' row, mRT is 0 and mSDPes comes out 0.
      mDTRAB = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
      If mDTRAB.Length > 0 Then
        mDTRBJ = mDTRAB(0)
        mRT = mDTRBJ("RIESGO_TRABAJO")
      Else
        mRT = 0.0
      End If

      ' Fixed quota on the base amount, not on the worker's salary. Example: base 100, 15 days, no
      ' extra day, DINCAP 1, mCP 20 gives 100 × 14 × 0.20 = 280.
      mSD = mSBC * (mPeriodo_.Dias + mQuincena + vSiPer - mDiasAus) * (mCP / 100)
      ' Only the salary above three times the base is charged. Example: salary 500 and base 100
      ' give (500 − 300) × days × mSBCp/100. A salary at or below 300 gives 0.
      If mTRABAJADOR.SueldoIntegrado > mTexc Then
        mSE = (mTRABAJADOR.SueldoIntegrado - mTexc) * (mPeriodo_.Dias + mQuincena + vSiPer - mDiasAus) * (mSBCp / 100)
      Else
        mSE = 0
      End If
      mSPS = mTRABAJADOR.SueldoIntegrado * (mPeriodo_.Dias + mQuincena + vSiPer - mDiasAus) * (mPD / 100)
      mSDA = mTRABAJADOR.SueldoIntegrado * (mPeriodo_.Dias + mQuincena + vSiPer - mDiasAus) * (mCRP / 100)
      ' Subtracts the whole DAUS total, unlike the three lines above, which subtract only DINCAP.
      mSDPes = mTRABAJADOR.SueldoIntegrado * (mPeriodo_.Dias + mQuincena + vSiPer - (mDiasAus + mDiasInc)) * (mRT / 100)
      '======================================================
      If mTRABAJADOR.SueldoIntegrado >= mSBC * 25 Then
        mSB = mSBC * mIVP * (mPeriodo_.Dias + mQuincena - (mDiasAus + mDiasInc)) * (mEEY / 100)
      Else
        mSB = mTRABAJADOR.SueldoIntegrado * (mPeriodo_.Dias + mQuincena + vSiPer - (mDiasAus + mDiasInc)) * (mEEY / 100)
      End If
      ' mGPM held the table rate until this line. From here on it holds the computed amount.
      mGPM = mTRABAJADOR.SueldoIntegrado * (mPeriodo_.Dias + mQuincena + vSiPer - (mDiasAus + mDiasInc)) * (mGPM / 100)
      '======================================================
      If mTRABAJADOR.SueldoIntegrado >= CDbl(mSBC * 25) Then
        ' mMemp is reused the same way: the rate read from "cvp" is replaced by the amount.
        mMemp = mSBC * mIVP * (mPeriodo_.Dias + mQuincena + vSiPer - (mDiasAus + mDiasInc)) * (mMemp / 100)
        ' This part counts the DNOM, SEPD and DPEND totals as its days instead of the period days
        ' minus absences.
        mAPINF = mSBC * mIVP * (mConceptos_("DNOM").Total + mConceptos_("SEPD").Total + mConceptos_("DPEND").Total + vSiPer) * (mAPINF / 100)
      Else
        mMemp = mTRABAJADOR.SueldoIntegrado * (mPeriodo_.Dias + mQuincena + vSiPer - (mDiasAus + mDiasInc)) * (mMemp / 100)
        mAPINF = mTRABAJADOR.SueldoIntegrado * (mConceptos_("DNOM").Total + mConceptos_("SEPD").Total + mConceptos_("DPEND").Total + vSiPer) * (mAPINF / 100)
      End If

      mConceptos_("PROIV").Total = mSB
      mConceptos_("PROCV").Total = mMemp
      ' Every assignment comes after all the calculations, so an exception earlier in the function
      ' leaves PIMSP, PROIV and PROCV unchanged.
      mConceptos_("PIMSP").Total = mSD + mSE + mSPS + mSDA + mSDPes + mSB + mGPM + mMemp
    Catch ex As Exception
      MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
    End Try
  End Function

  Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
      Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mPERIODO_ As CLS_PERIODO = mPERIODO

      ' mQUINCENA adds one day for categories starting with "S".
      Dim mQUINCENA As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
      Dim mPAGO_CONFIANZA As Integer
      Dim mAFIER As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
      mPAGO_CONFIANZA = 0
      ' Adds one paid day only when all five conditions hold: the start month has 31 days, the
      ' category starts with "Q", the period is a month end, the worker type starts with "C", and
      ' the PagoConfianza parameter is on.
      If mAFIER = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True _
         And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
        mPAGO_CONFIANZA = 1
      End If

      Dim mDIAS_AUS As Integer = mCONCEPTOS_("DAUS").Total
      ' Five percent of the integrated salary over the paid days. Example: 400 × (15 + 0 + 1 − 2)
      ' × 0.05 = 280.
      mCONCEPTOS_("PINFP").Total = mTRABAJADOR_.SueldoIntegrado * (mPERIODO_.Dias + mQUINCENA + mPAGO_CONFIANZA - mDIAS_AUS) * 0.05
    Catch ex As Exception
      MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
    End Try
  End Function

  Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
      Dim mPERIODO_ As CLS_PERIODO = mPERIODO
      Dim mDTRAB As DataRow()
      Dim mANTIGUEDAD_ANIOS As Integer
      Dim mDIAS_AGUINALDO As Integer
      Dim mMONTO As Double

      Dim mQUINCENA As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
      Dim mPAGO_CONFIANZA As Integer
      Dim mAFIER As Integer = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

      mPAGO_CONFIANZA = 0
      If mAFIER = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True _
         And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
        mPAGO_CONFIANZA = 1
      End If
      ' Completed years of service, and the + 1 makes the first year 1.
      mANTIGUEDAD_ANIOS = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

      ' Looks up the integration row for the worker type and seniority year. antiguedad is
      ' compared as a quoted value. With no row, mMONTO stays 0, so AGUI is set to 0.
      mDTRAB = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND " &
                                                    "antiguedad = '" & mANTIGUEDAD_ANIOS & "'")
      If mDTRAB.Length > 0 Then
        mDIAS_AGUINALDO = mDTRAB(0).Item("dias_aguinaldo")
        ' The yearly bonus days are prorated over the days paid, using the plain daily salary.
        ' Example: 15 bonus days and 15 paid days at 300 give 15/365 × 15 × 300 ≈ 184.93.
        mMONTO = mDIAS_AGUINALDO / 365.0 * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total + mPAGO_CONFIANZA) * mTRABAJADOR.SueldoDiario
      End If

      mCONCEPTOS_("AGUI").Total = mMONTO
    Catch ex As Exception
      MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
    End Try
  End Function

  Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
      Dim mPERIODO_ As CLS_PERIODO = mPERIODO
      Dim mDTRAB As DataRow()
      Dim mANTIGUEDAD_ANIOS As Integer
      Dim mDIAS_VACACIONES As Integer
      Dim mMONTO As Double

      Dim mQUINCENA As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
      Dim mPAGO_CONFIANZA As Integer
      Dim mAFIER As Integer = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

      mPAGO_CONFIANZA = 0
      If mAFIER = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True _
         And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
        mPAGO_CONFIANZA = 1
      End If
      ' Uses the same seniority rule as the bonus provision, so both read the same table row.
      mANTIGUEDAD_ANIOS = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


      mDTRAB = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND " &
                                                    "antiguedad = '" & mANTIGUEDAD_ANIOS & "'")
      If mDTRAB.Length > 0 Then
        mDIAS_VACACIONES = mDTRAB(0).Item("dias_vacaciones")
        ' Example: 12 vacation days and 15 paid days at 300 give 12/365 × 15 × 300 ≈ 147.95. A
        ' missing table row leaves PVAC at 0.
        mMONTO = mDIAS_VACACIONES / 365.0 * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total + mPAGO_CONFIANZA) * mTRABAJADOR.SueldoDiario
      End If

      mCONCEPTOS_("PVAC").Total = mMONTO
    Catch ex As Exception
      MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
    End Try
  End Function

  Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
      Dim mPERIODO_ As CLS_PERIODO = mPERIODO
      Dim mSAR As Double
      Dim mPAGO_CONFIANZA As Integer
      Dim mAFIER As Integer = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
      Dim mDIAS_AUS As Integer

      mPAGO_CONFIANZA = 0
      If mAFIER = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True _
         And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
        mPAGO_CONFIANZA = 1
      End If

      mDIAS_AUS = mCONCEPTOS_("DAUS").Total
      ' Two percent of the integrated salary. No "S" extra day is added here, unlike the IMSS and
      ' INFONAVIT provisions. Example: 400 × (15 + 0 − 0) × 0.02 = 120.
      mSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mPAGO_CONFIANZA - mDIAS_AUS) * 0.02
      mCONCEPTOS_("SAR").Total = mSAR
    Catch ex As Exception
      MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
    End Try
  End Function

  Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mDTRAB As DataRow()
      Dim mANTIGUEDAD_ANIOS As Integer
      Dim mDIAS_VACACIONES As Integer
      Dim mPORCENTAJE_PRIMA As Double
      Dim mMONTO As Double
      Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mQUINCENA As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)


      mANTIGUEDAD_ANIOS = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
      mDTRAB = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND " &
                                                    "antiguedad = '" & mANTIGUEDAD_ANIOS & "'")
      If mDTRAB.Length > 0 Then
        mDIAS_VACACIONES = mDTRAB(0).Item("dias_vacaciones")
        mPORCENTAJE_PRIMA = mDTRAB(0).Item("porcentaje_prima")
        ' Same proration as PVAC, scaled by the premium percentage, and without the extra
        ' confidence-pay day. Example: 147.95 × 25/100 ≈ 36.99.
        mMONTO = mDIAS_VACACIONES / 365.0 * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPORCENTAJE_PRIMA / 100.0)
      End If

      mCONCEPTOS_("PROPV").Total = mMONTO
    Catch ex As Exception
      MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
    End Try
  End Function

  Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTO As CLS_CONCEPTO
      Dim mClaveConcepto As String

      ' The three accumulators are cleared first so that repeated calls do not keep adding to
      ' earlier totals.
      mCONCEPTOS("2%SN").Total = 0
      mCONCEPTOS("B2%N").Total = 0
      mCONCEPTOS("BIETU").Total = 0
      For Each mCONCEPTO In mCONCEPTOS
        ' The trailing comma, together with the comma prefixed at the search, pins the match to
        ' whole keys.
        mClaveConcepto = mCONCEPTO.Clave.Trim & ","
        ' The key is searched between commas, so only a whole key of Conceptos2pSn matches.
        ' InStr is true for any nonzero position.
        If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mClaveConcepto) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
          ' The parameter is used directly as a multiplier, not divided by 100 as the table rates
          ' are.
          mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
          mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
        End If

        ' Spaces are stripped from the parameter list, so "A, B" matches like "A,B". BIETU adds
        ' any listed concept whatever its type, total or Totaliza flag.
        If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
          mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
        End If
      Next
    Catch ex As Exception
      MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
    End Try
  End Function

  Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTO As CLS_CONCEPTO
      ' Both totals are cleared before summing, so the function can be rerun after concepts
      ' change.
      mCONCEPTOS("PERC").Total = 0
      mCONCEPTOS("NOGR").Total = 0
      For Each mCONCEPTO In mCONCEPTOS
        If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
          mCONCEPTOS("PERC").Total += mCONCEPTO.Total
        End If

        ' NOGR takes "P" concepts of class AJUSTE even when Totaliza is off.
        If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
          mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
        End If
      Next
    Catch ex As Exception
      MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
    End Try
  End Function

  Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTO As CLS_CONCEPTO
      mCONCEPTOS("DEDU").Total = 0
      For Each mCONCEPTO In mCONCEPTOS
        ' Only concepts of type "D" with Totaliza set count toward DEDU.
        If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
          mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
        End If
      Next
    Catch ex As Exception
      MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
    End Try
  End Function

  Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
      Dim mPERIODO_ As CLS_PERIODO = mPERIODO
      ' Net pay is taken from PERC and DEDU as they stand when this runs.
      Dim vNeto As Double = mCONCEPTOS_("PERC").Total - mCONCEPTOS_("DEDU").Total

      ' The net lands in exactly one of TARJ, CHEQ or TOTA. A payment type that matches none of
      ' the three, after trimming and ignoring case, leaves all three at 0.
      mCONCEPTOS_("CHEQ").Total = 0
      mCONCEPTOS_("TOTA").Total = 0
      mCONCEPTOS_("TARJ").Total = 0

      If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
        mCONCEPTOS_("TARJ").Total = vNeto
      ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
        mCONCEPTOS_("CHEQ").Total = vNeto
      ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
        mCONCEPTOS_("TOTA").Total = vNeto
      End If
    Catch ex As Exception
      MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
    End Try
  End Function

  Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      ' These day counts are the DINCAP and DAUS totals that the provision functions read.
      mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
      mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
      ' TARJ is reset together with CHEQ.
      If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
        mCONCEPTOS("CHEQ").Total = 0
        mCONCEPTOS("TARJ").Total = 0
      Else
        ' Any payment type other than card or cheque, including EFECTIVO, clears TOTA instead.
        mCONCEPTOS("TOTA").Total = 0
      End If
    Catch ex As Exception
      MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Fills in zero-total perception concepts from their captured values, then resets their exempt
  ''' and taxable parts. Only mCONCEPTOS is used; the other collections and Operacion are not read.
  ''' </summary>
  Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
    Try
      Dim mCONCEPTO As CLS_CONCEPTO

      For Each mCONCEPTO In mCONCEPTOS
        ' Concepts that already have a nonzero total are left untouched. The type check trims and
        ' ignores case.
        If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
          ' The first nonzero of Cap1, Cap2 and Cap3 wins. Example: Cap1 0, Cap2 50, Cap3 80 gives
          ' 50.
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
          mCONCEPTO.Exento = 0
          ' Runs for every zero-total "P" concept, captured or not. The ClaseCon test is exact,
          ' with no trim, so "NORMAL " with a trailing space counts as not taxable.
          mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
        End If
      Next
    Catch ex As Exception
      MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Adds the taxable part (Total minus Exento) to one of three accumulators chosen by the
  ''' regulation code. Codes other than 80, 86 and 79 add nothing. Nothing here resets the
  ''' accumulators, so repeated calls keep adding.
  ''' </summary>
  Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Select Case mCONCEPTO.Reglamento
        Case 80 'PGR1
          mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
        Case 86 'PGR2
          mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
        Case 79 'PGR3
          mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
      End Select
    Catch ex As Exception
      MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
    End Try
  End Sub

#End Region

End Class
