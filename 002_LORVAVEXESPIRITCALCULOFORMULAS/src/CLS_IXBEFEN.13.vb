' Computes one worker's per-period payroll concept totals. Each public function reads the worker,
' the period, shared tables (dbPORCIMSS, gdtREgPATRONALES, dbTIPOSINTEGRACION) and gPARAMS02, then
' writes results into the Total of keyed entries in the concept collection. The functions pass
' data to each other only through that collection, so call order matters: DINCAP and DAUS before
' the provisions that subtract them, DNOM and DPEND before the seniority-based provisions, PERC
' and DEDU before the net-pay splits, and EXEN before its deductible split. Every function catches
' any exception, shows its message in a message box and returns normally, so any total not yet
' written keeps its previous value.
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Strings
Imports System.Math

Partial Public Class CLS_IXBEFEN : Implements I_FORMULARIO


#Region " Provision Imss "

    ''' <summary>
    ''' Copies the worker's rest-day count into DDESC unchanged. The period and the other
    ''' collections passed in are not read.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
               .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

        ''' <summary>
        ''' Fills DINCAP, which c_PIMSP later reads as the incapacity days to subtract, so this must
        ''' run before it.
        ''' </summary>
        Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                ' A captured entry wins whenever Cap1 is nonzero or Capturado is set. A capture
                ' flagged with Cap1 = 0 therefore forces zero days instead of falling back to the
                ' worker's own incapacity days.
                If .Item("DINCAP").Cap1 <> 0.0 Or .Item("DINCAP").Capturado = True Then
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
    ''' Builds PIMSP as the sum of eight amounts. Each is a daily base times a day count times a
    ''' percentage rate from the newest dbPORCIMSS row. The first four parts subtract only DINCAP
    ''' from the period days; the last four subtract DINCAP and DAUS. Two of the parts are also
    ''' published on their own as PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFINAL As CLS_PERIODO
            Dim mIMSS As Double
            Dim mGAPO As Double
            Dim mHOSGP As Double
            Dim mHOSCUOTA As Double
            Dim mENFFUP As Double
            Dim mINVA As Double
            Dim mRIESGO As Double
            Dim mRETIRO As Double
            Dim mGUARDERIA As Double
            Dim mINFONAVIT As Double
            Dim mAPINF As Double
            Dim mMAXFIN As Double
            Dim mMAX As Double
            Dim mSMDF As Double
            Dim vALOR As Double


            Dim mDINCAP As Integer
            Dim mDAUS As Integer
            Dim tREGP() As DataRow
            Dim tIMSS() As DataRow
            Dim mRESGOELAB As DataRow

            Dim mPTRAB As Double
            Dim mPTRABEXMI As Double
            Dim mFONSOV As Double
            Dim mFONSOR As Double
            Dim mRIESGOT As Double

            Dim mVALORPORCRIESGO As Double

            Dim mIVP As Double
            Dim mIVST As Double
            Dim mCFP As Double
            Dim mCVP As Double
            Dim mIVPAUX As Double
            Dim mCFPAUX As Double
            Dim mCVPAUX As Double

            mFINAL = mPERIODO
            With mCONCEPTOS


                mSMDF = gPARAMS02.SalarioMinimoDf
                ' Two salary thresholds derived from the daily minimum. With SalarioMinimoDf =
                ' 100, the cap mMAX is 2500 and the lower threshold mMAXFIN is 300.
                mMAX = mSMDF * 25
                mMAXFIN = mSMDF * 3
                ' The newest rate row dated on or before the period start date wins. With no row,
                ' every rate stays 0.
                tIMSS = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                If tIMSS.Length > 0 Then
                    mRESGOELAB = tIMSS(0)
                    ' These seven columns have no null check. A DBNull here raises a cast
                    ' exception, which the handler below catches, so PROIV, PROCV and PIMSP are
                    ' all left unwritten.
                    mCFP = mRESGOELAB("cfp")
                    mCVP = mRESGOELAB("cpp")
                    mHOSCUOTA = mRESGOELAB("pdp")
                    mFONSOV = mRESGOELAB("crpp")
                    mFONSOR = mRESGOELAB("ivp")
                    mGUARDERIA = mRESGOELAB("guard")
                    mIVST = mRESGOELAB("ivst")
                    ' IIf evaluates both branches, but reading a null column just returns DBNull
                    ' without throwing. Only these three columns fall back to 0 when null.
                    mINFONAVIT = IIf(Not IsDBNull(mRESGOELAB("retiro")), mRESGOELAB("retiro"), 0) ' porcentaje infonavit
                    mCVPAUX = IIf(Not IsDBNull(mRESGOELAB("cvp")), mRESGOELAB("cvp"), 0)  'CESANTIA
                    mCFPAUX = IIf(Not IsDBNull(mRESGOELAB("APINF")), mRESGOELAB("APINF"), 0)  'APORTACION FIJA
                End If
                ' Assigning the Double Total to an Integer rounds to nearest with ties to even, so
                ' 2.5 days becomes 2 and 3.5 becomes 4.
                mDAUS = .Item("DAUS").Total
                mDINCAP = .Item("DINCAP").Total


                'RIESGO
                tREGP = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If tREGP.Length > 0 Then
                    mRESGOELAB = tREGP(0)
                    mRIESGO = mRESGOELAB("RIESGO_TRABAJO")
                Else
                    mRIESGO = 0
                End If

                ' This fixed part is based on the minimum wage, not the worker's salary. For
                ' example, SMDF 100, 15 period days and 2 incapacity days give 100 × 13 × cfp /
                ' 100.
                mIMSS = mSMDF * (mPERIODO.Dias - mDINCAP) * (mCFP / 100)

                ' Only the salary above 3 × SMDF counts. With SMDF 100 and integrated salary 400,
                ' the excess is 100, so 100 × 13 days × cpp / 100. This must run before mCVP is
                ' overwritten further down, while it still holds the cpp rate.
                If mTRABAJADOR.SueldoIntegrado > mMAXFIN Then
                    mGAPO = ((mTRABAJADOR.SueldoIntegrado - mMAXFIN) * (mPERIODO.Dias - mDINCAP)) * (mCVP / 100)
                Else
                    mGAPO = 0
                End If

                mHOSGP = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDINCAP)) * (mHOSCUOTA / 100)
                mENFFUP = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDINCAP)) * (mFONSOV / 100)

                ' Both DINCAP and DAUS are excluded here. For example, 15 days − (2 + 1) leaves 12
                ' days of salary.
                mRIESGOT = ((mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDINCAP + mDAUS))) * (mRIESGO / 100))


                ' At or above 25 × SMDF, the base becomes SMDF × ivst instead of the salary. With
                ' SMDF 100, a salary of 3000 (≥ 2500) uses 100 × ivst per day, while a salary of
                ' 2400 uses 2400.
                If mTRABAJADOR.SueldoIntegrado >= mMAX Then
                    mINVA = (mSMDF * mIVST * (mPERIODO.Dias - (mDINCAP + mDAUS))) * (mFONSOR / 100)
                Else
                    mINVA = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDINCAP + mDAUS))) * (mFONSOR / 100)
                End If

               
                ' The right-hand side still reads mGUARDERIA as the guard rate. The assignment
                ' then replaces that rate with the amount, so this line must not run twice.
                mGUARDERIA = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDINCAP + mDAUS))) * (mGUARDERIA / 100)
                ' Applies the same 25 × SMDF cap. mCVP changes here from the cpp rate to an amount
                ' computed with the cvp rate. mIVP counts DNOM + DPEND days rather than the period
                ' days.
                If mTRABAJADOR.SueldoIntegrado >= mMAX Then
                    mCVP = (mSMDF * mIVST * (mPERIODO.Dias - (mDINCAP + mDAUS))) * (mCVPAUX / 100)
                    mIVP = (mSMDF * mIVST * (.Item("DNOM").Total + .Item("DPEND").Total)) * (mCFPAUX / 100)
                Else
                  
                    mCVP = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDINCAP + mDAUS))) * (mCVPAUX / 100)
                    mIVP = (mTRABAJADOR.SueldoIntegrado * (.Item("DNOM").Total + .Item("DPEND").Total)) * (mCFPAUX / 100)
                End If
                ' PROIV and PROCV hold copies of two parts that are also summed into PIMSP.
                .Item("PROIV").Total = mINVA
                .Item("PROCV").Total = mCVP
                .Item("PIMSP").Total = mIMSS + mGAPO + mHOSGP + mENFFUP + mRIESGOT + mINVA + mGUARDERIA + mCVP
            End With

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes 5% of the integrated salary over the period days minus DAUS, with no salary cap. For
    ''' example, 400 × (15 − 1) × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDAUS As Integer
            With mCONCEPTOS
                mDAUS = .Item("DAUS").Total
                .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDAUS)) * 0.05
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates annual bonus days from dbTIPOSINTEGRACION over the days in DNOM plus DPEND. When no
    ''' factor row matches, mAGUINALDO stays 0, so PROAG is overwritten with 0 rather than keeping
    ''' its old value.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Seniority counts completed years. A hire in the last month of one year and a
                ' period ending in the first month of the next gives 0 + 1 = 1.
                Dim mYEAR As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mFACTOR As DataRow()
                Dim mDIASAGUINALDO As Integer
                Dim mMONTO As Double
                Dim mAGUINALDO As Double

                'Cargamos los datos el factor de integración
                'si lo encontramos guardas los datos
                mFACTOR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mYEAR & "'")
                If mFACTOR.Length > 0 Then
                    mDIASAGUINALDO = mFACTOR(0).Item("dias_aguinaldo")
                    ' VB's / is floating-point division, so 15 / 365 does not truncate to 0. For
                    ' example, 15 bonus days, 15 paid days and a daily salary of 300 give 15 / 365
                    ' × 15 × 300 ≈ 184.93.
                    mAGUINALDO = (mDIASAGUINALDO / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PROAG").Total = mAGUINALDO
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the same prorated bonus as c_PROAG, from the same lookup and formula, but stores it
    ''' in AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mYEAR As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mFACTOR As DataRow()
                Dim mDIASAGUINALDO As Integer
                Dim mMONTO As Double
                Dim mAGUINALDO As Double

                'Cargamos los datos el factor de integración
                'si lo encontramos guardas los datos
                mFACTOR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mYEAR & "'")
                If mFACTOR.Length > 0 Then
                    mDIASAGUINALDO = mFACTOR(0).Item("dias_aguinaldo")
                    mAGUINALDO = (mDIASAGUINALDO / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("AGUI").Total = mAGUINALDO
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same seniority lookup, taking dias_vacaciones instead. For example, 6 days, 15 paid
    ''' days and a daily salary of 300 give 6 / 365 × 15 × 300 ≈ 73.97. No matching row writes 0 to
    ''' PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mYEAR As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mFACTOR As DataRow()
                Dim mDIASVACACIONES As Integer
                Dim mMONTO As Double
                Dim mVACACIONES As Double

                'Cargamos los datos el factor de integración
                'si lo encontramos guardas los datos
                mFACTOR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mYEAR & "'")
                If mFACTOR.Length > 0 Then
                    mDIASVACACIONES = mFACTOR(0).Item("dias_vacaciones")
                    mVACACIONES = (mDIASVACACIONES / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PVAC").Total = mVACACIONES
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Multiplies the prorated vacation amount by the row's porcentaje_prima. Continuing the
    ''' example above, 73.97 × 25 / 100 ≈ 18.49. No matching row writes 0 to PROPV.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mYEAR As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mFACTOR As DataRow()
                Dim mDIASVACACIONES As Integer
                Dim mPORCPRIMA As Double
                Dim mMONTO As Double
                Dim mVACACIONES As Double

                'Cargamos los datos el factor de integración
                'si lo encontramos guardas los datos
                mFACTOR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mYEAR & "'")
                If mFACTOR.Length > 0 Then
                    mDIASVACACIONES = mFACTOR(0).Item("dias_vacaciones")
                    mPORCPRIMA = mFACTOR(0).Item("porcentaje_prima")
                    mVACACIONES = (mDIASVACACIONES / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPORCPRIMA / 100)
                End If

                .Item("PROPV").Total = mVACACIONES
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes 2% of the integrated salary over the period days minus DAUS. For example, 400 × (15 −
    ''' 1) × 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDAUS As Integer
            Dim mSAR As Double


            With mCONCEPTOS
                mDAUS = .Item("DAUS").Total
                mSAR = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDAUS)) * 0.02  'PORCENTAJE SAR
                .Item("SAR").Total = mSAR
            End With

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#End Region 

#Region " Percepciones "

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Both accumulators are cleared first so that repeated calls do not add onto earlier
            ' results. If an exception interrupts the loop, they are left as partial sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each CELEM As CLS_CONCEPTO In mCONCEPTOS
                ' The type test is case-sensitive after Trim. A "P" concept can count in both PERC
                ' (when Totaliza is set) and NOGR (when its class is AJUSTE).
                If CELEM.TipoConcepto.Trim = "P" And CELEM.Totaliza Then
                    With mCONCEPTOS("PERC")
                        .Total += CELEM.Total
                    End With
                End If
                If CELEM.TipoConcepto.Trim = "P" And CELEM.ClaseCon.Trim = "AJUSTE" Then
                    With mCONCEPTOS("NOGR")
                        .Total += CELEM.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Clears DEDU, then sums every Trim-equal "D" concept flagged Totaliza. c_CHEQ and the
            ' other net-pay functions read this total.
            mCONCEPTOS("DEDU").Total = 0
            For Each CELEM As CLS_CONCEPTO In mCONCEPTOS
                If CELEM.TipoConcepto.Trim = "D" And CELEM.Totaliza Then
                    With mCONCEPTOS("DEDU")
                        .Total += CELEM.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCHEQ As Double

            With mCONCEPTOS

                ' Net pay is PERC − DEDU, so c_PERC and c_DEDU must have run first.
                mCHEQ = .Item("PERC").Total - .Item("DEDU").Total
                ' All three payment fields are cleared so that only the one matching TipoPago
                ' holds the net. The match ignores case and surrounding spaces. Any other payment
                ' type leaves all three at 0.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mCHEQ
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mCHEQ
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mCHEQ
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCHEQ As Double
            Dim mSGIRO As Double
            With mCONCEPTOS

                ' Same split as c_CHEQ_NOMINA_ELECTRONICA_, plus an overdraft step that runs only
                ' when DEDU is nonzero.
                mCHEQ = .Item("PERC").Total - .Item("DEDU").Total
                'CREACION DE SOBRE GIRO
                If Not .Item("DEDU").Total = 0 Then
                    Dim mERROR As Integer = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mCHEQ, mPERIODO.Clave.Trim)
                    If mCHEQ < 0 Then
                        mSGIRO = mCHEQ * -1
                        .Item("SGIRO").Total = mSGIRO
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mCHEQ
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mCHEQ
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mCHEQ
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function


    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Applies only to TARJETA or CHEQUE. Any other payment type leaves CHEQ1 untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Subtracts only concepts 51, 59, 65 and REDO from PERC, not the whole DEDU
                    ' total.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If  'mTRABAJADOR.TipoPago 

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Only EFECTIVO workers get TOTA set to PERC − DEDU. For everyone else, TOTA keeps
            ' whatever value it already had.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEXEN As Double = 0
            For Each CELEM As CLS_CONCEPTO In mCONCEPTOS
                ' VB evaluates And before Or. A concept counts if it is a "P" with a nonzero
                ' Total, or if its key is "49" whatever its type or Total.
                If CELEM.TipoConcepto.Trim = "P" And CELEM.Total <> 0 Or CELEM.Clave.Trim = "49" Then
                    mEXEN += CELEM.Exento
                End If
            Next
            ' EXEN is replaced rather than accumulated, so calling this again gives the same
            ' result. c_EXEN_DEDUCIBLE_ reads this total.
            mCONCEPTOS("EXEN").Total = mEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function


    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFACTOR1 As Double
            Dim mEXENNOVA1 As Double
            Dim mEXENVIEJA1 As Double
            With mCONCEPTOS
                ' FactorSubcidio is a percentage. With 30 and EXEN 1000, EXDED gets 300 and EXNDE
                ' gets 700. When the factor is 0, both outputs keep their previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    mFACTOR1 = (gPARAMS02.FactorSubcidio / 100)
                    mEXENVIEJA1 = .Item("EXEN").Total * mFACTOR1
                    mEXENNOVA1 = .Item("EXEN").Total - mEXENVIEJA1
                    .Item("EXDED").Total = mEXENVIEJA1
                    .Item("EXNDE").Total = mEXENNOVA1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
