' Computes one worker's payroll concepts for a period: employer social-security provisions,
' housing and retirement provisions, bonus and vacation provisions, and then totals for
' perceptions, deductions, net pay by payment type, exempt and taxed amounts, and a payroll
' surcharge. Each method reads totals from named concepts in the shared collection and writes its
' result back into one or more concepts, so call order matters. The day counts (DINCAP, DVAC,
' DAUS) must be in place before the provisions read them, and PERC and DEDU must be summed before
' CHEQ, CHEQ1 and TOTA. Rates come from the global tables gPARAMS02, dbPORCIMSS, gdtREgPATRONALES
' and dbTIPOSINTEGRACION. Errors are shown in a message box and are not rethrown.
Imports LORVAVEX.MODELO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_COMUN
Imports LORVAVEX.ESPIRIT.MOD_ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.OPERACION
Imports LORVAVEX.ESPIRIT.CALCULO.PERIODO
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTO
Imports LORVAVEX.ESPIRIT.CALCULO.TRABAJADOR

Partial Public Class CLS_SOLVER : Implements I_FORMULARIO

''' <summary>
''' Builds PIMSP as the sum of eight employer components, each a salary base times a day count times
''' a percentage rate, and also stores two of them, PROIV and PROCV, on their own.
''' </summary>
Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
  Try
    Dim F As CLS_PERIODO = mPERIODO
    Dim C1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
    Dim SPMG As Double
    Dim EG3SMP, EG3SMCBP As Double
    Dim IVA_G, CPPP_PPR, PDP_PPR, AP, PPINF, ENS, RET, CVP_PPR, PPIV, PPCV, CRPP, IV_SINCAP, PPEYM, PPRT As Double
    Dim I, J As Integer
    Dim dblSUELDO_MINIMO As Double
    Dim dblTOPE_25_SMGDF As Double
    Dim dblTOPE3_SMGDF As Double
    Dim arrNOM_PORCIIMSS As DataRow()
    Dim rowNOM_PORCIIMSS As DataRow
    Dim T_RIESGO As Double
    Dim arrREGISTOP As DataRow()
    Dim rowTRABAJADOR As DataRow
    Dim PPINV_PROV_INVALIDEZ As Double
    Dim ivst As Double

    ' Both caps scale the daily minimum wage. With a minimum of 100, the 25x cap is 2500 and the
    ' 3x cap is 300.
    dblSUELDO_MINIMO = gPARAMS02.SalarioMinimoDf
    dblTOPE_25_SMGDF = dblSUELDO_MINIMO * 25
    dblTOPE3_SMGDF = dblSUELDO_MINIMO * 3

    ' Takes the newest rate row whose FECHA is not after the period's start. If there is none,
    ' every rate stays 0, and so does every component below.
    arrNOM_PORCIIMSS = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

    If arrNOM_PORCIIMSS.Length > 0 Then
      rowNOM_PORCIIMSS = arrNOM_PORCIIMSS(0)
      ' Variable names do not match the column names, so check the column when changing a rate:
      ' CPPP_PPR comes from cfp, PDP_PPR from cpp, AP from pdp and PPINF from crpp. Only retiro,
      ' cvp and APINF are guarded against DBNull here.
      CPPP_PPR = rowNOM_PORCIIMSS("cfp") : PDP_PPR = rowNOM_PORCIIMSS("cpp")
      AP = rowNOM_PORCIIMSS("pdp") : PPINF = rowNOM_PORCIIMSS("crpp")
      IVA_G = rowNOM_PORCIIMSS("ivp") : ENS = rowNOM_PORCIIMSS("guard")
      ivst = rowNOM_PORCIIMSS("ivst")
      RET = IIf(Not IsDBNull(rowNOM_PORCIIMSS("retiro")), rowNOM_PORCIIMSS("retiro"), 0)
      CVP_PPR = IIf(Not IsDBNull(rowNOM_PORCIIMSS("cvp")), rowNOM_PORCIIMSS("cvp"), 0)
      PPINV_PROV_INVALIDEZ = IIf(Not IsDBNull(rowNOM_PORCIIMSS("APINF")), rowNOM_PORCIIMSS("APINF"), 0)
    End If

    I = C1("DAUS").Total
    J = C1("DINCAP").Total

    ' Uses the first employer-register row for the worker's key. With no row, the work-risk rate
    ' is 0, so PPRT is 0.
    arrREGISTOP = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
    If arrREGISTOP.Length > 0 Then
      rowTRABAJADOR = arrREGISTOP(0)
      T_RIESGO = rowTRABAJADOR("RIESGO_TRABAJO")
    Else
      T_RIESGO = 0
    End If

    ' This fixed part is based on the minimum wage, not on the worker's salary, and excludes only
    ' incapacity days. With minimum 100, Dias 15, J 1 and cfp 20, the result is 100*14*0.20 = 280.
    SPMG = dblSUELDO_MINIMO * (F.Dias - J) * (CPPP_PPR / 100)

    ' Only the part of the integrated salary above 3 minimum wages is charged. With SI 500, a cap
    ' of 300, 14 days and cpp 1.1, the result is 200*14*0.011 = 30.8. At or below the cap it is 0.
    If Not mTRABAJADOR.SueldoIntegrado <= dblTOPE3_SMGDF Then
      EG3SMP = (mTRABAJADOR.SueldoIntegrado - dblTOPE3_SMGDF) * (F.Dias - J) * (PDP_PPR / 100)
    Else
      EG3SMP = 0
    End If

    EG3SMCBP = (mTRABAJADOR.SueldoIntegrado * (F.Dias - J)) * (AP / 100)
    PPEYM = (mTRABAJADOR.SueldoIntegrado * (F.Dias - J)) * (PPINF / 100)
    ' From here on, the days exclude both incapacity and absence, whereas the components above
    ' excluded only incapacity.
    PPRT = (mTRABAJADOR.SueldoIntegrado * (F.Dias - (J + I))) * (T_RIESGO / 100)

    ' At or above 25 minimum wages, the base is the minimum wage times ivst instead of the
    ' worker's salary. With minimum 100, ivst 25, SI 3000, 13 days and ivp 0.625, the result is
    ' 100*25*13*0.00625 = 203.125.
    If mTRABAJADOR.SueldoIntegrado >= dblTOPE_25_SMGDF Then
      PPIV = dblSUELDO_MINIMO * ivst * (F.Dias - (J + I)) * (IVA_G / 100)
    Else
      PPIV = (mTRABAJADOR.SueldoIntegrado * (F.Dias - (J + I))) * (IVA_G / 100)
    End If

    CRPP = (mTRABAJADOR.SueldoIntegrado * (F.Dias - (J + I))) * (ENS / 100)

    If mTRABAJADOR.SueldoIntegrado >= dblTOPE_25_SMGDF Then
      PPCV = dblSUELDO_MINIMO * ivst * (F.Dias - (J + I)) * (CVP_PPR / 100)
      ' The days here are DVIG+DVAC+DPEND rather than the period days less absences.
      IV_SINCAP = (dblSUELDO_MINIMO * ivst * (C1("DVIG").Total + C1("DVAC").Total + C1("DPEND").Total) * (PPINV_PROV_INVALIDEZ / 100))
    Else
      PPCV = (mTRABAJADOR.SueldoIntegrado * (F.Dias - (J + I))) * (CVP_PPR / 100)
      IV_SINCAP = (mTRABAJADOR.SueldoIntegrado * (C1("DVIG").Total + C1("DVAC").Total + C1("DPEND").Total) * (PPINV_PROV_INVALIDEZ / 100))
    End If

    C1("PROIV").Total = PPIV
    C1("PROCV").Total = PPCV
    ' IV_SINCAP is not part of this sum.
    C1("PIMSP").Total = SPMG + EG3SMP + EG3SMCBP + PPEYM + PPRT + PPIV + CRPP + PPCV

  Catch ex As Exception
    ' A failure part way leaves any concepts written before it as they were and leaves the rest
    ' unchanged.
    MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
  End Try

End Function

''' <summary>
''' Charges 5% of the integrated salary over the period days less absence days. With SI 500, 15 days
''' and 2 absences, the result is 500*13*0.05 = 325.
''' </summary>
Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

  Try
    Dim T As CLS_TRABAJADORc = mTRABAJADOR
    Dim C1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
    Dim I As Integer

    I = C1("DAUS").Total
    C1("PINFP").Total = (T.SueldoIntegrado * (mPERIODO.Dias - I)) * 0.05

  Catch ex As Exception
    MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
  End Try

End Function


''' <summary>
''' Provisions the yearly bonus as a fraction of a year: bonus days over 365, times the days in
''' DVIG+DVAC+DPEND, times the daily salary.
''' </summary>
Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
  Try
    Dim C1 As CLS_COLLECTION_CONCEPTOS, TOTYEAR, DiasAguinaldo As Integer
    Dim PPAG_PROV_AGUINALDO As Double
    Dim arrTIPOSINT As DataRow()

    C1 = mCONCEPTOS

    ' Seniority counts completed years of service up to the period end.
    TOTYEAR = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
    'se le agrego +1 para que me dé la antigüedad. ejemplo: Tiene 5 meses de antigüedad me daba 0, con el +1 me da 1.

    arrTIPOSINT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "'" & " AND antiguedad = '" & TOTYEAR & "'")

    ' The lookup matches the worker type and the seniority year exactly. With no matching row,
    ' PROAG is written as 0, which overwrites any earlier value. With 15 bonus days, 15 counted
    ' days and a daily salary of 400, the result is 15/365*15*400 ≈ 246.58.
    If arrTIPOSINT.Length > 0 Then
      DiasAguinaldo = arrTIPOSINT(0)("dias_aguinaldo")
      PPAG_PROV_AGUINALDO = (DiasAguinaldo / 365) * (C1("DVIG").Total + C1("DVAC").Total + C1("DPEND").Total) * mTRABAJADOR.SueldoDiario
    End If

    C1("PROAG").Total = PPAG_PROV_AGUINALDO

  Catch ex As Exception
    MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
  End Try
End Function


''' <summary>
''' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_ but writes the result to AGUI,
''' so the two concepts hold equal values for the same inputs.
''' </summary>
Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
  Try
    Dim C1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
    Dim TOTYEAR, DiasAguinaldo As Integer
    Dim AG_PROV_AGUINALDO As Double
    Dim arrTIPOSINT As DataRow()

    TOTYEAR = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
    'se le agrego +1 para que me dé la antigüedad. ejemplo: Tiene 5 meses de antigüedad me daba 0, con el +1 me da 1.

    arrTIPOSINT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "'" & " AND antiguedad = '" & TOTYEAR & "'")

    If arrTIPOSINT.Length > 0 Then
      DiasAguinaldo = arrTIPOSINT(0)("dias_aguinaldo")
      AG_PROV_AGUINALDO = (DiasAguinaldo / 365) * (C1("DVIG").Total + C1("DVAC").Total + C1("DPEND").Total) * mTRABAJADOR.SueldoDiario
    End If

    C1("AGUI").Total = AG_PROV_AGUINALDO

  Catch ex As Exception
    MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
  End Try
End Function


''' <summary>
''' Provisions vacations as vacation days over 365, times the days in DVIG+DVAC+DPEND, times the
''' daily salary. With no matching seniority row, PVAC is set to 0.
''' </summary>
Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
  Try
    Dim C1 As CLS_COLLECTION_CONCEPTOS, TOTYEAR As Integer
    Dim PV_PROV_VACACIONES As Double
    Dim DiasVacaciones As Integer
    Dim arrTIPOSINT As DataRow()

    C1 = mCONCEPTOS

    TOTYEAR = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
    'se le agrego +1 para que me dé la antigüedad. ejemplo: Tiene 5 meses de antigüedad me daba 0, con el +1 me da 1.

    arrTIPOSINT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "'" & " AND antiguedad = '" & TOTYEAR & "'")

    If arrTIPOSINT.Length > 0 Then
      DiasVacaciones = arrTIPOSINT(0)("dias_vacaciones")
      PV_PROV_VACACIONES = (DiasVacaciones / 365) * (C1("DVIG").Total + C1("DVAC").Total + C1("DPEND").Total) * mTRABAJADOR.SueldoDiario
    End If

    C1("PVAC").Total = PV_PROV_VACACIONES
  Catch ex As Exception
    MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
  End Try
End Function

''' <summary>
''' Applies the premium percentage from the same seniority row to the vacation provision. With 12
''' vacation days, 15 counted days, a daily salary of 400 and 25%, the result is 12/365*15*400*0.25
''' ≈ 49.32.
''' </summary>
Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

  Try
    Dim C1 As CLS_COLLECTION_CONCEPTOS, TOTYEAR As Integer
    Dim arrTIPOSINT As DataRow()
    Dim DiasVacaciones As Integer
    Dim porcentaje_prima As Double
    Dim PRP_PROV_PRIMA_VACACIONES As Double

    C1 = mCONCEPTOS

    TOTYEAR = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
    'se le agrego +1 para que me dé la antigüedad. ejemplo: Tiene 5 meses de antigüedad me daba 0, con el +1 me da 1.

    arrTIPOSINT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "'" & " AND antiguedad = '" & TOTYEAR & "'")

    If arrTIPOSINT.Length > 0 Then
      DiasVacaciones = arrTIPOSINT(0)("dias_vacaciones")
      porcentaje_prima = arrTIPOSINT(0)("porcentaje_prima")
      PRP_PROV_PRIMA_VACACIONES = ((DiasVacaciones / 365) * (C1("DVIG").Total + C1("DVAC").Total + C1("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100))
    End If

    C1("PROPV").Total = PRP_PROV_PRIMA_VACACIONES

  Catch ex As Exception
    MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
  End Try
End Function

''' <summary>
''' Charges 2% of the integrated salary over the period days less absence days. With SI 500, 15 days
''' and 2 absences, the result is 500*13*0.02 = 130.
''' </summary>
Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
  Try
    Dim T As CLS_TRABAJADORc = mTRABAJADOR
    Dim C1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
    Dim I As Integer
    Dim SAR As Double

    I = C1("DAUS").Total
    SAR = T.SueldoIntegrado * (mPERIODO.Dias - I) * 0.02
    C1("SAR").Total = SAR
  Catch ex As Exception
    MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
  End Try
End Function

''' <summary>
''' Resetting PERC first keeps repeated runs on the same collection from accumulating.
''' </summary>
Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
  Try
    'PERCEPCION == "P" Totalizan
    mCONCEPTOS("PERC").Total = 0
    For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
      ' Only perception-type concepts flagged Totaliza are added, and the type code is compared
      ' after trimming.
      If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
        mCONCEPTOS("PERC").Total += mCONCEPTO.Total
      End If
    Next
  Catch ex As Exception
    MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
  End Try
End Function

''' <summary>
''' Mirrors c_PERC_PERCEPCIONES_ for deduction-type concepts, which it sums into DEDU after
''' resetting it.
''' </summary>
Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
  Try
    mCONCEPTOS("DEDU").Total = 0
    For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
      If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
        mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
      End If
    Next

  Catch ex As Exception
    MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
  End Try
End Function

''' <summary>
''' Sets CHEQ only for card or check payment, compared case-insensitively. For other payment types
''' CHEQ keeps its previous value.
''' </summary>
Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
  Try
    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
      With mCONCEPTOS
        '4/5/2014, se resto el ingreso gravados y exentos ya que si se agrega el percepcion bruta, genera doble.
        .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
      End With
    End If
  Catch ex As Exception
    MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
  End Try
End Function

''' <summary>
''' Unlike CHEQ, this subtracts only concepts 51, 59, 65 and REDO from PERC rather than the whole
''' DEDU total.
''' </summary>
Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
  Try
    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
      With mCONCEPTOS
        '4/5/2014, se resto el ingreso gravados y exentos ya que si se agrega el percepcion bruta, genera doble.
        .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
      End With
    End If
  Catch ex As Exception
    MessageBox.Show("c_CHEQ1_ : " & ex.Message)
  End Try
End Function

''' <summary>
''' Cash workers get their net amount in TOTA instead of CHEQ, using the same PERC minus DEDU.
''' </summary>
Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
  Try
    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
      With mCONCEPTOS
        '4/5/2014, se agrego la totalidad de las deducciones
        .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
      End With
    End If
  Catch ex As Exception
    MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
  End Try
End Function

''' <summary>
''' Sums the Exento amount of every concept in the collection, regardless of type or Totaliza.
''' </summary>
Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

  Try
    Dim Exento_Para_Efectivo As Double = 0

    For Each CC As CLS_CONCEPTO In mCONCEPTOS
      Exento_Para_Efectivo += CC.Exento
    Next
    mCONCEPTOS("EXEN").Total = Exento_Para_Efectivo

  Catch ex As Exception
    MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
  End Try
End Function

''' <summary>
''' Splits taxed amounts by regulation type into PGR1, PGR2 and PGR3. Concepts of any other
''' regulation type are ignored, and all three totals are rewritten even when they are 0.
''' </summary>
Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

  Try
    Dim Sindical As Double = 0
    Dim Fonacot As Double = 0
    Dim Fonacon As Double = 0

    For Each CC As CLS_CONCEPTO In mCONCEPTOS
      With CC
        Select Case .Reglamento
          Case enumTiposReglamento.redoSindical 'TR_SINDICAL
            Sindical += .Gravado
          Case enumTiposReglamento.redoFonacot 'TR_FONACOT
            Fonacot += .Gravado
          Case enumTiposReglamento.redoFonacon 'TR_FONACON
            Fonacon += .Gravado
        End Select
      End With
    Next
    mCONCEPTOS("PGR1").Total = Sindical
    mCONCEPTOS("PGR2").Total = Fonacot
    mCONCEPTOS("PGR3").Total = Fonacon
  Catch ex As Exception
    MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
  End Try
End Function

Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
  Try
    Dim sCONCEPTO As String

    mCONCEPTOS("2%SN").Total = 0
    For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
      ' The key is matched between commas in the comma-wrapped list, so "1" does not match
      ' "12," or "21,".
      sCONCEPTO = mCONCEPTO.Clave.Trim & ","
      ' InStr returns a position, so any nonzero value counts as a match. With the list "1, 12",
      ' the searched text is ",1,12,", so key 12 matches ",12," and key 2 does not.
      If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & sCONCEPTO) And (mCONCEPTO.TipoConcepto.Trim = "P") And mCONCEPTO.Total <> 0 And (mCONCEPTO.Totaliza = True) Then
        ' The parameter is multiplied directly, without dividing by 100 as the rate columns above
        ' are. A parameter of 0.02 on a total of 1000 adds 20.
        mCONCEPTOS("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
      End If
    Next
  Catch ex As Exception
    MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
  End Try
End Function

''' <summary>
''' Copies the worker's incapacity, vacation and absence days into DINCAP, DVAC and DAUS, where the
''' provision methods read them. It then zeroes CHEQ for card or check payment, or TOTA for any
''' other payment type.
''' </summary>
Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

  Try
    mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
    mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
    mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
      mCONCEPTOS("CHEQ").Total = 0
    Else
      mCONCEPTOS("TOTA").Total = 0
    End If
  Catch ex As Exception
    MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
  End Try
End Function

End Class
