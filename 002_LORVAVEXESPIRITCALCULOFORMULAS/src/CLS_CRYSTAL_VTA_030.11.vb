' Computes payroll concept totals for one worker and one period: worked days, seventh day, absence
' and disability days, employer provisions, and the perceptions total. Each method reads and
' writes entries of the concept collection by code, so later methods depend on totals written by
' earlier ones (DAUS, DINCAP, DVIG, DNOM, DPEND). The callers must order the calls with that in
' mind, and PERC has to run last. Rates and factors come from the shared gPARAMS02 parameters and
' the global tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. Any exception is shown in
' a message box, and totals assigned before the failure stay as they were.
Imports System.Windows.Forms
Imports ConsoftCore
Imports ConsoftLogic
Imports Procnasa

Partial Public Class CLS_CRYSTAL_VTA_030
   Implements I_FORMULARIO
   '
   '  METODOS DE CALCULO  '
   '
   Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim rTRABAJADOR As CLS_TRABAJADORc
      Dim rPERIODO As CLS_PERIODO
      Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Dim mdias_vacaciones As Double = 0
      Dim mausentismos As Double = 0
      Try
         rTRABAJADOR = mTRABAJADOR
         rPERIODO = mPERIODO
         rCONCEPTOS = mCONCEPTOS
         ' When DVIG is flagged as captured, its Cap1 becomes the total and none of the day
         ' arithmetic below runs.
         If rCONCEPTOS("DVIG").Capturado = True Then
            rCONCEPTOS("DVIG").Total = rCONCEPTOS("DVIG").Cap1
         Else
            'Dias Vacaciones
            mdias_vacaciones = rCONCEPTOS("DVAC").Total + rCONCEPTOS("DIASC").Total + rCONCEPTOS("DPXP").Total
            ' This absence sum only feeds the fortnight rule further down. It is not subtracted
            ' from the worked days.
            mausentismos = _
            rCONCEPTOS("DIASF").Total + _
            rCONCEPTOS("DIASO").Total + rCONCEPTOS("DIASP").Total + _
            rCONCEPTOS("DIASR").Total + rCONCEPTOS("DIASS").Total
            ' Worked days minus vacation-type days. For example, 15 worked days with DVAC 3, DIASC
            ' 0 and DPXP 0 gives 12.
            rCONCEPTOS("DVIG").Total = rTRABAJADOR.DiasTrabajados - mdias_vacaciones
            ' Si no se paga la vigencia y trabaja por quincena ..........
            If gPARAMS02.PagoVigencia = "NO" Then
               ' Applies only when the period category starts with "Q" and absences exceed worked
               ' days. For example, 16 absence days against 15 worked days resets DVIG to the full
               ' 15, and the vacation deduction is dropped.
               If Mid(rPERIODO.Categoria, 1, 1) = "Q" And _
                    mausentismos > rTRABAJADOR.DiasTrabajados Then
                  rCONCEPTOS("DVIG").Total = rTRABAJADOR.DiasTrabajados
               End If
            End If
            ' A negative result, when vacation days exceed worked days, is clamped to 0.
            If rCONCEPTOS("DVIG").Total < 0 Then rCONCEPTOS("DVIG").Total = 0
         End If
      Catch ex As Exception
         MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & rTRABAJADOR.Clave.Trim & "): " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Writes SEPD from DNOM and DVIG, and also writes DAUS. If this method runs after
   ''' c_DAUS_DiasAusentismos, it overwrites that method's DAUS, and the reverse is also true.
   ''' </summary>
   Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim rTRABAJADOR As CLS_TRABAJADORc
      Dim rPERIODO As CLS_PERIODO
      Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Dim mdias
      Try
         rTRABAJADOR = mTRABAJADOR
         rPERIODO = mPERIODO
         rCONCEPTOS = mCONCEPTOS
         If gPARAMS02.PagoVigencia = "NO" Then
            mdias = rCONCEPTOS("DNOM").Total / 6
         Else
            mdias = rCONCEPTOS("DVIG").Total / 6
         End If
         ' Cap1 is one sixth of DNOM and Total is one sixth of DVIG. For example, DVIG 12 gives a
         ' SEPD total of 2.
         rCONCEPTOS("SEPD").Cap1 = rCONCEPTOS("DNOM").Total / 6
         rCONCEPTOS("SEPD").Total = rCONCEPTOS("DVIG").Total / 6
         ' A 7-day period leaves both SEPD values at 0.
         If rPERIODO.Dias = 7 Then
            rCONCEPTOS("SEPD").Cap1 = 0
            rCONCEPTOS("SEPD").Total = 0
         End If
         ' Without paid validity, DAUS is the sum of all eight absence and disability concepts,
         ' and DINCAP is part of that sum.
         If gPARAMS02.PagoVigencia = "NO" Then
            rCONCEPTOS("DAUS").Total = _
            rCONCEPTOS("DIASF").Total +
                  rCONCEPTOS("DINCAP").Total +
                  rCONCEPTOS("DIASM").Total +
                  rCONCEPTOS("DIAST").Total +
                  rCONCEPTOS("DIASO").Total +
                  rCONCEPTOS("DIASP").Total +
                  rCONCEPTOS("DIASR").Total +
                  rCONCEPTOS("DIASS").Total
         Else
            ' With paid validity, DAUS is set to the constant 7 and does not depend on recorded
            ' absences.
            rCONCEPTOS("DAUS").Total = 7
         End If
      Catch ex As Exception
         MessageBox.Show("c_SEPD_SeptimoDia (" & rTRABAJADOR.Clave.Trim & "): " & ex.Message)
      End Try
   End Function
   Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         ' A nonzero Cap1 or the captured flag counts as a manual entry and takes priority.
         ' Otherwise the worker's own absence day count is used.
         If rCONCEPTOS("DAUS").Cap1 <> 0 Or rCONCEPTOS("DAUS").Capturado = True Then
            rCONCEPTOS("DAUS").Total = rCONCEPTOS("DAUS").Cap1
         Else
            rCONCEPTOS("DAUS").Total = rTRABAJADOR.DiasAusentismo
         End If
      Catch ex As Exception
         MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
      End Try
   End Function
   Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim rPERIODO As CLS_PERIODO = mPERIODO
         Dim tAUSENTISMOS As DataTable = rTRABAJADOR.GetAusentismos
         Dim mfiltro As String
         Dim DRs() As DataRow
         Dim mNdiasAus As Integer
         ' If the worker has no absence table, the count stays at its default 0, so DPE is still
         ' written as 0.
         If Not tAUSENTISMOS Is Nothing Then
            ' Both period dates are inclusive and are written as #MM/dd/yyyy# literals for
            ' DataTable.Select. Only rows of type 'PE' are kept.
            mfiltro = "(fecha_ausentismo>=#" & Format(rPERIODO.FechaInicial, "MM/dd/yyyy") & "#)" & _
                     " AND " & _
                     "(fecha_ausentismo<=#" & Format(rPERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & _
                     " AND " & _
                     "(tipo_ausentismo IN ('PE'))"
            DRs = tAUSENTISMOS.Select(mfiltro)
            ' Each matching row counts as one day.
            mNdiasAus = DRs.Length
         End If
         rCONCEPTOS("DPE").Total = mNdiasAus
      Catch ex As Exception
         MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
      End Try
   End Function
   Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         ' Copies the worker's rest days unchanged. No manual capture is checked here, unlike DAUS
         ' and DINCAP.
         rCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
      Catch ex As Exception
         MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
      End Try
   End Function
   Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         ' Same priority as DAUS: a manual Cap1 or the captured flag wins over the worker's
         ' disability days.
         If rCONCEPTOS("DINCAP").Cap1 <> 0 Or rCONCEPTOS("DINCAP").Capturado = True Then
            rCONCEPTOS("DINCAP").Total = rCONCEPTOS("DINCAP").Cap1
         Else
            rCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
         End If
      Catch ex As Exception
         MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Builds the employer provision from several rate components over billable days. It needs DAUS,
   ''' DINCAP, DNOM and DPEND to be filled first, and it also writes PROCV.
   ''' </summary>
   Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim rPERIODO As CLS_PERIODO
      Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Dim rTRABAJADOR As CLS_TRABAJADORc
      Dim DRs() As DataRow
      Dim DR As DataRow
      Dim mumadf, mlimuma25, mlimuma3 As Double
      Dim mcfp, mcpp, mpdp, mcrpp, mrt, miv, mgp, mivst, mguard, mcvp As Double
      Dim mcuota_fija, mexcedente, mprest_dinero, mgastos_med, mriesgo, minvalidez, mguarderias As Double
      Dim mDiasAusIMSS As Integer
      Dim mDiasAusINF As Integer
      Dim mdia_30 As Integer
      Dim mAPINF As Double
      Try
         rPERIODO = mPERIODO
         rCONCEPTOS = mCONCEPTOS
         rTRABAJADOR = mTRABAJADOR

         ' The base daily amount is the UMA value when the concept's AplicaUma is "SI"; otherwise
         ' it is the minimum wage.
         mumadf = IIf(rCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
         ' Thresholds at 25 and 3 times the base. For example, a base of 100 gives 2500 and 300.
         mlimuma25 = mumadf * 25
         mlimuma3 = mumadf * 3
         ' Días del mes
         Dim mddm As Integer = Date.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
         mdia_30 = 0
         ' This takes the newest rate row dated no later than the period's start date. If no row
         ' matches, every rate stays 0 and every component below comes out 0.
         DRs = dbPORCIMSS.Select("FECHA<=#" & rPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
         If DRs.Length > 0 Then
            DR = DRs(0)
            mcfp = DR("cfp")
            mcpp = DR("cpp")
            mpdp = DR("pdp")
            mcrpp = DR("crpp")
            miv = DR("ivp")
            mguard = DR("guard")
            mivst = DR("ivst")
            ' Only retiro, cvp and APINF fall back to 0 when null. The other columns are converted
            ' directly, so a null there jumps to the catch before any total is written.
            mgp = IIf(Not IsDBNull(DR("retiro")), DR("retiro"), 0)
            mcvp = IIf(Not IsDBNull(DR("cvp")), DR("cvp"), 0)
            mAPINF = IIf(Not IsDBNull(DR("APINF")), DR("APINF"), 0)
         End If

         ' DAUS minus DINCAP, so disability days plus this value add back up to DAUS in the
         ' formulas below.
         mDiasAusIMSS = rCONCEPTOS("DAUS").Total - rCONCEPTOS("DINCAP").Total
         mDiasAusINF = rCONCEPTOS("DINCAP").Total

         'Riesgo de trabajo se saca del archivo de registros patronales
         DRs = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
         ' The first matching employer registration row supplies the work risk rate. A worker with
         ' no row gets a risk component of 0.
         If DRs.Length > 0 Then
            DR = DRs(0)
            mrt = DR("RIESGO_TRABAJO")
         Else
            mrt = 0
         End If

         ' Fixed fee, excess, cash benefits and medical components subtract only disability days.
         ' For example, Dias 15 and DINCAP 1 gives 14 days.
         mcuota_fija = (mumadf) * (mPERIODO.Dias + mdia_30 - mDiasAusINF) * (mcfp / 100)
         ' Only the part of the integrated wage above 3 times the base is charged. For example,
         ' wage 400 with base 100 gives (400 - 300) * 14 * cpp / 100.
         If mTRABAJADOR.SueldoIntegrado > mlimuma3 Then
            mexcedente = (mTRABAJADOR.SueldoIntegrado - mlimuma3) * (mPERIODO.Dias + mdia_30 - mDiasAusINF) * (mcpp / 100)
         Else
            mexcedente = 0
         End If
         mprest_dinero = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias + mdia_30 - mDiasAusINF) * (mpdp / 100)
         mgastos_med = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias + mdia_30 - mDiasAusINF) * (mcrpp / 100)
         ' Risk, invalidity, childcare and the cvp component subtract all of DAUS. For example,
         ' Dias 15, DAUS 3 and DINCAP 1 gives 15 - (1 + 2) = 12 days.
         mriesgo = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias + mdia_30 - (mDiasAusINF + mDiasAusIMSS)) * (mrt / 100)
         ' From 25 times the base upward, the wage is replaced by the base times the ivst factor,
         ' so this component stops growing with the wage.
         If mTRABAJADOR.SueldoIntegrado >= mlimuma25 Then
            minvalidez = (mumadf) * (mivst) * (mPERIODO.Dias - (mDiasAusINF + mDiasAusIMSS)) * (miv / 100)
         Else
            minvalidez = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias + mdia_30 - (mDiasAusINF + mDiasAusIMSS)) * (miv / 100)
         End If
         mguarderias = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias + mdia_30 - (mDiasAusINF + mDiasAusIMSS)) * (mguard / 100)

         'apinf en base UMA
         Dim motra, otra As Double
         ' The same 25-times cap rule applies to the cvp component and to the APINF amount. The
         ' APINF amount counts DNOM plus DPEND days instead of period days.
         If mTRABAJADOR.SueldoIntegrado >= mlimuma25 Then
            motra = (mumadf) * (mivst) * (mPERIODO.Dias + mdia_30 - (mDiasAusINF + mDiasAusIMSS)) * (mcvp / 100)
            otra = (mumadf) * (mivst) * (rCONCEPTOS("DNOM").Total + rCONCEPTOS("DPEND").Total + mdia_30) * (mAPINF / 100)
         Else
            motra = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias + mdia_30 - (mDiasAusINF + mDiasAusIMSS)) * (mcvp / 100)
            otra = (mTRABAJADOR.SueldoIntegrado) * (rCONCEPTOS("DNOM").Total + rCONCEPTOS("DPEND").Total + mdia_30) * (mAPINF / 100)
         End If
         '***************************************************************

         rCONCEPTOS("PROIV").Total = minvalidez
         ' The cvp component is stored on its own under PROCV and is also included in the PIMSP
         ' total below.
         rCONCEPTOS("PROCV").Total = motra

         ' The PIMSP total is the sum of the eight components computed above.
         rCONCEPTOS("PIMSP").Total = mcuota_fija + mexcedente + mprest_dinero + mgastos_med + mriesgo + minvalidez + mguarderias + motra
      Catch ex As Exception
         MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Charges 0.05 of the integrated wage per billable day, where billable days are the period days
   ''' plus the extra day from the rule below, minus absences.
   ''' </summary>
   Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim rPERIODO As CLS_PERIODO = mPERIODO
         Dim mDiasAusINF As Integer
         Dim mddm As Integer
         Dim mdia_30 As Integer
         mddm = Date.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
         ' Cero, si no es un mes de 31 días o no es una quincena o no es la segunda quincena;
         ' uno si además el trabajador es de confianza y está el parámetro de "Pagar por mes completo"
         mdia_30 = 0
         If mddm = 31 And Mid(rPERIODO.Categoria, 1, 1) = "Q" And rPERIODO.IsMesFin And Mid(rTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
            And gPARAMS02.PagoConfianza Then
            mdia_30 = 1
         End If
         ' Takes all of DAUS, disability included. For example, wage 500, Dias 15, one extra day
         ' and DAUS 2 gives 500 * 14 * 0.05 = 350.
         mDiasAusINF = rCONCEPTOS("DAUS").Total
         rCONCEPTOS("PINFP").Total = _
         rTRABAJADOR.SueldoIntegrado * (rPERIODO.Dias + mdia_30 - mDiasAusINF) * 0.05
      Catch ex As Exception
         MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Spreads the yearly bonus days from the seniority table over DNOM plus DPEND days at the daily
   ''' wage.
   ''' </summary>
   Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Try
         Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim mantig As Integer
         Dim mdias_vac As Integer
         Dim DRs() As DataRow
         Dim mmultip_agui As Double

         ' Completed years of service, and one is added. Someone hired in December whose period
         ' ends the next January falls on seniority row 1.
         mantig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, _
                             mPERIODO.FechaFinal) + 1

         ' Looks up the row for the worker type and the seniority row number. The number is
         ' compared as quoted text. With no matching row, the result stays 0 and PROAG is written
         ' as 0.
         Dim cp As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & _
            "' AND antiguedad = '" & mantig & "'"
         DRs = dbTIPOSINTEGRACION.Select(cp)
         If DRs.Length > 0 Then
            mdias_vac = DRs(0)("dias_aguinaldo")
            ' For example, 15 bonus days, DNOM 15, DPEND 0 and daily wage 365 give (15 / 365) * 15
            ' * 365 = 225.
            mmultip_agui = (mdias_vac / 365) * (rCONCEPTOS("DNOM").Total + _
                                             rCONCEPTOS("DPEND").Total) * _
                                             mTRABAJADOR.SueldoDiario
         End If
         rCONCEPTOS("PROAG").Total = mmultip_agui
      Catch ex As Exception
         MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Same bonus proration as c_PROAG_PROVISION_AGUINALDO_, except that the extra day from the
   ''' 31-day rule is added to the day count, and the result goes to AGUI.
   ''' </summary>
   Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim rPERIODO As CLS_PERIODO = mPERIODO
         Dim mantig As Integer
         Dim mdias_vac As Integer
         Dim DRs() As DataRow
         Dim mmultip_agui As Double
         Dim mddm As Integer
         Dim mdia_30 As Integer
         mddm = Date.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
         ' Cero, si no es un mes de 31 días o no es una quincena o no es la segunda quincena;
         ' uno si además el trabajador es de confianza y está el parámetro de "Pagar por mes completo"
         mdia_30 = 0
         If mddm = 31 And Mid(rPERIODO.Categoria, 1, 1) = "Q" And rPERIODO.IsMesFin And Mid(rTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
            And gPARAMS02.PagoConfianza Then
            mdia_30 = 1
         End If

         mantig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, _
                             mPERIODO.FechaFinal) + 1

         Dim cp As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & _
            "' AND antiguedad = '" & mantig & "'"
         DRs = dbTIPOSINTEGRACION.Select(cp)
         If DRs.Length > 0 Then
            mdias_vac = DRs(0)("dias_aguinaldo")
            ' With the extra day, 15 bonus days, DNOM 15, DPEND 0 and daily wage 365 give (15 /
            ' 365) * 16 * 365 = 240.
            mmultip_agui = (mdias_vac / 365) * (rCONCEPTOS("DNOM").Total + _
                                             rCONCEPTOS("DPEND").Total + mdia_30) * _
                                             mTRABAJADOR.SueldoDiario
         End If
         rCONCEPTOS("AGUI").Total = mmultip_agui
      Catch ex As Exception
         MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Prorates the table's vacation days over DNOM, DPEND and the extra day at the daily wage, and
   ''' writes the result to PVAC. It yields 0 when the seniority row is missing.
   ''' </summary>
   Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim rPERIODO As CLS_PERIODO = mPERIODO
         Dim mantig As Integer
         Dim mdias_vac As Integer
         Dim DRs() As DataRow
         Dim mmultip_agui As Double
         Dim mddm As Integer
         Dim mdia_30 As Integer
         mddm = Date.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
         ' Cero, si no es un mes de 31 días o no es una quincena o no es la segunda quincena;
         ' uno si además el trabajador es de confianza y está el parámetro de "Pagar por mes completo"
         mdia_30 = 0
         If mddm = 31 And Mid(rPERIODO.Categoria, 1, 1) = "Q" And rPERIODO.IsMesFin And Mid(rTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
            And gPARAMS02.PagoConfianza Then
            mdia_30 = 1
         End If

         mantig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, _
                             mPERIODO.FechaFinal) + 1

         Dim cp As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & _
            "' AND antiguedad = '" & mantig & "'"
         DRs = dbTIPOSINTEGRACION.Select(cp)
         If DRs.Length > 0 Then
            ' Reads the dias_vacaciones column here, not dias_aguinaldo, so only the source column
            ' differs from the AGUI calculation.
            mdias_vac = DRs(0)("dias_vacaciones")
            mmultip_agui = (mdias_vac / 365) * (rCONCEPTOS("DNOM").Total + _
                                             rCONCEPTOS("DPEND").Total + mdia_30) * _
                                             mTRABAJADOR.SueldoDiario
         End If
         rCONCEPTOS("PVAC").Total = mmultip_agui
      Catch ex As Exception
         MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Prorates vacation days like PVAC but without the extra day, then scales by the table's prima
   ''' percentage.
   ''' </summary>
   Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim mantig As Integer
         Dim mporcentaje As Double
         Dim mdias_vac As Integer
         Dim DRs() As DataRow
         Dim mmultip_propv As Double

         '*****************************************************************
         '*****************************************************************
         mantig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, _
                             mPERIODO.FechaFinal) + 1

         Dim cp As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & _
            "' AND antiguedad = '" & mantig & "'"
         DRs = dbTIPOSINTEGRACION.Select(cp)
         If DRs.Length > 0 Then
            mdias_vac = DRs(0)("dias_vacaciones")
            mporcentaje = DRs(0)("porcentaje_prima")
            ' For example, 12 vacation days, 25 percent, DNOM 15 and daily wage 365 give (12 /
            ' 365) * 15 * 365 * 0.25 = 45.
            mmultip_propv = (mdias_vac / 365) * (rCONCEPTOS("DNOM").Total + _
                                                 rCONCEPTOS("DPEND").Total) * _
                                                 mTRABAJADOR.SueldoDiario * _
                                                 (mporcentaje / 100)
         End If
         rCONCEPTOS("PROPV").Total = mmultip_propv
      Catch ex As Exception
         MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Charges 0.02 of the integrated wage per billable day, using the same extra-day rule and full
   ''' DAUS subtraction as the housing provision.
   ''' </summary>
   Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                  ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Try
         Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim rPERIODO As CLS_PERIODO = mPERIODO
         '*****************************************************************
         '*****************************************************************
         Dim mSAR As Double
         Dim mDiasAusIMSS As Integer
         Dim mdia_30 As Integer

         Dim mddm As Integer
         mddm = Date.DaysInMonth(Year(rPERIODO.FechaInicial), Month(rPERIODO.FechaInicial))
         ' Cero, si no es un mes de 31 días o no es una quincena o no es la segunda quincena;
         ' uno si además el trabajador es de confianza y está el parámetro de "Pagar por mes completo"
         mdia_30 = 0
         If mddm = 31 And Mid(rPERIODO.Categoria, 1, 1) = "Q" And rPERIODO.IsMesFin And Mid(rTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
             And gPARAMS02.PagoConfianza Then
            mdia_30 = 1
         End If

         mDiasAusIMSS = rCONCEPTOS("DAUS").Total
         ' For example, wage 500, Dias 15, no extra day and DAUS 2 give 500 * 13 * 0.02 = 130.
         mSAR = rTRABAJADOR.SueldoIntegrado * (rPERIODO.Dias + mdia_30 - mDiasAusIMSS) * 0.02
         rCONCEPTOS("SAR").Total = mSAR
      Catch ex As Exception
         MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Sets a fixed sports amount for a narrow group of workers and writes nothing for anyone else.
   ''' </summary>
   Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Try
         Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

         ' All four conditions must hold: the worker is active, type "SAB", company "003" and
         ' branch "043". Otherwise AYDE keeps whatever total it already had instead of being
         ' reset.
         If rTRABAJADOR.Activo Then
            If rTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
               If rTRABAJADOR.ClaveCompania.Trim = "003" And _
                  rTRABAJADOR.ClaveSucursal.Trim = "043" Then
                  rCONCEPTOS("AYDE").Total = 210
               End If
            End If
         End If

      Catch ex As Exception
         MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Totals the perception concepts, so it must run after every concept it sums has been computed.
   ''' </summary>
   Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
               ByVal mPERIODO As CLS_PERIODO,
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         ' Both accumulators start from 0 on each call, which keeps repeated runs from adding onto
         ' earlier totals.
         mCONCEPTOS("PERC").Total = 0
         mCONCEPTOS("NOGR").Total = 0
         Dim c As CLS_CONCEPTO
         For Each c In mCONCEPTOS
            ' Only type "P" concepts flagged to totalize go into PERC.
            If c.TipoConcepto.Trim = "P" And c.Totaliza = True Then
               mCONCEPTOS("PERC").Total += c.Total
            End If
            ' Type "P" concepts of class "AJUSTE" go into NOGR. A concept that also totalizes is
            ' counted in both PERC and NOGR.
            If c.TipoConcepto.Trim = "P" And c.ClaseCon.Trim = "AJUSTE" Then
               mCONCEPTOS("NOGR").Total += c.Total
            End If
         Next
      Catch ex As Exception
         MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
      End Try
   End Function
End Class
