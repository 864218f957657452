' Payroll formula routines: each one takes a worker, a period and the concept collection, reads
' other concepts' totals plus global parameters and lookup tables (gPARAMS02, dbPORCIMSS,
' gdtREgPATRONALES, dbTIPOSINTEGRACION), and writes its result into the Total of one or more named
' concepts. The provision routines estimate employer costs from the integrated or daily wage and
' counts of paid, absent and incapacity days. PERC and DEDU must be totalled before the net-pay
' routine runs, since it subtracts one from the other to spread the result over the payment
' concepts. Each routine catches its own errors and shows a message box, so totals written before
' the failure stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CLS_GENERALES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

#Region "PROVISIONES"

    ''' <summary>
    ''' Builds the IMSS provision as the sum of eight parts, each a rate from the newest dbPORCIMSS
    ''' row times a wage base times a day count; day counts start from the period days, add one when
    ''' the category begins with "S", and subtract incapacity days (or, for most parts, all DAUS
    ''' days).
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mrowIMSS As DataRow
            'SE DESIGNA UN SALARIO MÍNIMO SI CALCULO FOMNA ES SI EN CASO CONTRARIO SE DESIGNA SALARIO PARAMETRICO.   04-01-2024
            Dim mSALARIO_MINIMO As Double = IIf(mCON("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Example: a base of 100 gives a cap of 2500 for the invalidity and retirement parts
            ' and a threshold of 300 for the sickness excess.
            Dim mSALARIO_TOPE As Double = (mSALARIO_MINIMO * 25)
            Dim mTOPE_MM As Double = (mSALARIO_MINIMO * 3)
            Dim mPER_ORD As Double
            Dim mEXCED As Double
            Dim mPatron_Enf As Double
            Dim mObrero_Enf As Double
            Dim mObrero_GyP As Double
            Dim mPatron_GyP As Double
            Dim mRIESGO As Double
            Dim misr As Double
            Dim mGuardaterias As Double
            Dim mPatron_IV As Double
            Dim mRetiro As Double
            Dim CVP_IV As Double 'SE AGREGA EL VALOR PARA LE CAMPO DE CVP   04-01-2024
            Dim APINF As Double 'SE AGREGA EL VALOR PARA LE CAMPO DE APINF   04-01-2024

            Dim mTOTAL As Double
            Dim mDiaHabil As Integer = IIf(Strings.Mid(mPER.Categoria, 1, 1) = "S", 1, 0)

            Dim mAyer As Integer = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            ' Unlike the INFONAVIT, bonus and vacation routines, this one never sets the extra
            ' month-end day, so mDiasMes adds nothing to any day count here.
            Dim mDiasMes = 0
            ' Rates come from the newest row dated on or before the period's final date. With no
            ' row every rate stays 0, so every component comes out 0.
            Dim drows As DataRow() = dbPORCIMSS.Select("FECHA<='" & mPER.FechaFinal & "'", "FECHA DESC")
            If drows.Length > 0 Then
                With drows(0)
                    mPatron_Enf = .Item("cfp")
                    mObrero_Enf = .Item("cpp")
                    mObrero_GyP = .Item("pdp")
                    mPatron_GyP = .Item("crpp")
                    misr = .Item("ivp")
                    mGuardaterias = .Item("guard")
                    mPatron_IV = .Item("ivst")
                    ' Only retiro, cvp and APINF fall back to 0 on DBNull; a null in any other
                    ' rate column fails the assignment and lands in the catch.
                    mRetiro = IIf(IsDBNull(drows(0).Item("retiro")) = False, drows(0).Item("retiro"), 0) 'CAMPO 1 DEL MÓDULO IMSS   04-01-2024
                    CVP_IV = IIf(IsDBNull(drows(0).Item("cvp")) = False, drows(0).Item("cvp"), 0)
                    APINF = IIf(IsDBNull(drows(0).Item("APINF")) = False, drows(0).Item("APINF"), 0)

                End With
            End If

            ' Totals are Doubles converted to Integer here, so fractional day counts are rounded;
            ' mDiasInca + mDiasIMSS always adds back up to the DAUS total.
            Dim mDiasIMSS As Integer = mCON("DAUS").Total - mCON("DINCAP").Total
            Dim mDiasInca As Integer = mCON("DINCAP").Total

            ' The worker key has its quotes doubled so it stays a valid filter string; with no
            ' employer-register row the risk rate is 0.
            drows = gdtREgPATRONALES.Select(String.Format("CLAVE_TRABAJADOR = '{0}'", Replace(mTRABAJADOR.Clave, "'", "''")))
            If drows.Length > 0 Then
                With drows(0)
                    mRIESGO = .Item("RIESGO_TRABAJO")
                End With
            Else
                mRIESGO = 0
            End If

            ' Example: base 100, 15 period days, "S" category, 2 incapacity days, rate 20.4 gives
            ' 100 * (15 + 1 - 2) * 0.204 = 285.6.
            mPER_ORD = mSALARIO_MINIMO * (mPER.Dias + mDiaHabil + mDiasMes - mDiasInca) * (mPatron_Enf / 100)

            ' Only the part of the integrated wage above three base wages pays this rate: with
            ' base 100 and wage 400, 100 per day is charged.
            If mTRABAJADOR.SueldoIntegrado > mTOPE_MM Then
                mEXCED = ((mTRABAJADOR.SueldoIntegrado - mTOPE_MM) * (mPER.Dias + mDiaHabil + mDiasMes - mDiasInca) * (mObrero_Enf / 100))
            Else
                mEXCED = 0
            End If

            ' These lines overwrite the rate variables with amounts, so each rate must be read in
            ' its own formula before it is replaced.
            mObrero_GyP = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDiaHabil + mDiasMes - mDiasInca) * (mObrero_GyP / 100)
            mPatron_GyP = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDiaHabil + mDiasMes - mDiasInca) * (mPatron_GyP / 100)
            ' Risk subtracts both incapacity and absence days. Example: wage 400, 15 days, "S"
            ' category, DAUS 3, rate 0.5 gives 400 * 13 * 0.005 = 26.
            mRIESGO = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDiaHabil + mDiasMes - (mDiasInca + mDiasIMSS)) * (mRIESGO / 100)

            ' At or above the 25-base cap the invalidity part switches from the worker's wage to
            ' the base wage times the ivst value.
            If mTRABAJADOR.SueldoIntegrado >= mSALARIO_TOPE Then
                misr = mSALARIO_MINIMO * mPatron_IV * (mPER.Dias + mDiaHabil - (mDiasInca + mDiasIMSS)) * (misr / 100)
            Else
                misr = (mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDiaHabil + mDiasMes - (mDiasInca + mDiasIMSS))) * (misr / 100)
            End If

            mGuardaterias = (mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDiaHabil + mDiasMes - (mDiasInca + mDiasIMSS))) * (mGuardaterias / 100)

            ' The same cap decides the retirement part (using the cvp rate) and the CVP amount,
            ' whose days come from the DNOM, SEPD and DPEND totals instead of the period days.
            If mTRABAJADOR.SueldoIntegrado >= mSALARIO_TOPE Then
                mRetiro = mSALARIO_MINIMO * mPatron_IV * (mPER.Dias + mDiaHabil + mDiasMes - (mDiasInca + mDiasIMSS)) * (CVP_IV / 100)
                CVP_IV = mSALARIO_MINIMO * mPatron_IV * (mCON("DNOM").Total + mCON("SEPD").Total + mCON("DPEND").Total + mDiasMes) * (APINF / 100)  'SE AGREGA CALCULO PARA sPELRIRIO DEL ERROR FORMULA CVP  04-01-2024
            Else
                mRetiro = (mTRABAJADOR.SueldoIntegrado * (mPER.Dias + mDiaHabil + mDiasMes - (mDiasInca + mDiasIMSS))) * (CVP_IV / 100)
                CVP_IV = (mTRABAJADOR.SueldoIntegrado * (mCON("DNOM").Total + mCON("SEPD").Total + mCON("DPEND").Total + mDiasMes)) * (APINF / 100)
            End If

            ' The invalidity and retirement amounts are also stored apart in PROIV and PROCV, and
            ' both are included again in the PIMSP total below.
            mCON("PROIV").Total = misr
            mCON("PROCV").Total = mRetiro

            mCON("PIMSP").Total = mPER_ORD + mEXCED + mObrero_GyP + mPatron_GyP + mRIESGO + misr + mGuardaterias + mRetiro

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' INFONAVIT provision: 5% of the integrated wage over the period days, plus the "S" day and
    ''' the month-end day, minus all DAUS days.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer = mPERIODO

            Dim mDias As Integer
            Dim mDiasPagoPatrones As Integer
            Dim mInfona As Double
            Dim mAyer As Integer = Date.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))

            Dim mDiaHabil As Integer = IIf(Strings.Mid(mPer.Categoria, 1, 1) = "S", 1, 0)
            Dim mDiasMes = 0

            ' The extra day applies only when the starting month has 31 days, the category starts
            ' with "Q", the period closes the month, the worker type starts with "C" and
            ' PagoConfianza is on.
            If mAyer = 31 And Strings.Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin = True And Strings.Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mDiasMes = 1
            End If
            mDias = mCons("DAUS").Total

            ' Example: wage 500, 15 days, "Q" category with the extra day, DAUS 2 gives 500 * (15
            ' + 0 + 1 - 2) * 0.05 = 350.
            mInfona = mTrab.SueldoIntegrado * (mPer.Dias + mDiaHabil + mDiasMes - mDias) * 0.05
            mCons("PINFP").Total = mInfona

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Christmas bonus provision: the yearly bonus days for the worker type and seniority are
    ''' prorated over the days paid this period and multiplied by the daily wage.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim drow As DataRow()
            Dim mANTIG As Integer

            Dim mDiaHabil As Integer = IIf(Strings.Mid(mPer.Categoria, 1, 1) = "S", 1, 0)
            Dim mAyer As Integer = Date.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
            Dim mDiasMes = 0

            If mAyer = 31 And Strings.Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin = True And Strings.Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mDiasMes = 1
            End If

            Dim mANT As Integer
            ' Completed years of service, plus one, give the seniority key of the integration
            ' table. Example: hired in December 2020, period ending January 2022 gives 2.
            mANT = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim mImporte As Double
            Dim mDias As Integer
            ' The seniority key is compared as quoted text; with no matching row the amount stays
            ' 0 and AGUI is still overwritten with 0.
            drow = dbTIPOSINTEGRACION.Select(String.Format("CLAVE_FACTOR = '{0}' AND antiguedad = '{1}'", mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''"), mANT))
            If drow.Length > 0 Then
                mDias = drow(0).Item("dias_aguinaldo")
                ' Example: 15 bonus days, 15 paid days, no extra day, daily wage 300 gives 15 /
                ' 365 * 15 * 300, about 184.93.
                mImporte = ((mDias / 365) * (mCons("DNOM").Total + mCons("SEPD").Total + mCons("DPEND").Total + mDiasMes)) * mTRABAJADOR.SueldoDiario
            End If
            mCons("AGUI").Total = mImporte
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation provision, built exactly like the bonus one but reading dias_vacaciones from the
    ''' same integration row.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim drow As DataRow()
            Dim mANTIG As Integer

            Dim mDiaHabil As Integer = IIf(Strings.Mid(mPer.Categoria, 1, 1) = "S", 1, 0)
            Dim mAyer As Integer = Date.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
            Dim mDiasMes = 0

            If mAyer = 31 And Strings.Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin = True And Strings.Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mDiasMes = 1
            End If

            Dim mANT As Integer
            ' Same seniority key as the bonus: completed years at the period's final date plus
            ' one.
            mANT = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim mImporte As Double
            Dim mDias As Integer
            drow = dbTIPOSINTEGRACION.Select(String.Format("CLAVE_FACTOR = '{0}' AND antiguedad = '{1}'", mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''"), mANT))
            If drow.Length > 0 Then
                mDias = drow(0).Item("dias_vacaciones")
                mImporte = ((mDias / 365) * (mCons("DNOM").Total + mCons("SEPD").Total + mCons("DPEND").Total + mDiasMes)) * mTRABAJADOR.SueldoDiario
            End If
            mCons("PVAC").Total = mImporte
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision: 2% of the integrated wage over the period days, plus the month-end day, minus
    ''' all DAUS days; the "S" category day is not added here.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mImporte As Double
            Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
            Dim mDias As Integer
            Dim mDeduDia = 0
            If mDiasMes = 31 And Strings.Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin = True And Strings.Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mDeduDia = 1
            End If

            ' Example: wage 400, 15 days, no extra day, DAUS 1 gives 400 * 14 * 0.02 = 112.
            mDias = mCons("DAUS").Total

            'Debe multiplicarse por 0.02 y no se usa el hard code de 30 dias, en el 15 se considera 15 dias, en el 28 deben ser 28
            'las centenas se consideran 100
            mImporte = mTRABAJADOR.SueldoIntegrado * (mPer.Dias + mDeduDia - mDias) * 0.02


            mCons("SAR").Total = mImporte
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium provision: vacation days prorated over paid days, times the daily wage and
    ''' the row's premium percentage; unlike the vacation provision it adds no month-end day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim drow As DataRow()
            Dim mImporte As Double
            Dim mDias As Integer
            Dim mDiaHabil As Integer = IIf(Strings.Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim mANT As Integer
            Dim mPorcSAR As Double
            mANT = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drow = dbTIPOSINTEGRACION.Select(String.Format("CLAVE_FACTOR = '{0}' AND antiguedad = '{1}'", mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''"), mANT))
            If drow.Length > 0 Then
                mDias = drow(0).Item("dias_vacaciones")
                mPorcSAR = drow(0).Item("porcentaje_prima")
                ' Example: 12 vacation days, 15 paid days, daily wage 300, premium 25 gives 12 /
                ' 365 * 15 * 300 * 0.25, about 36.99.
                mImporte = ((mDias / 365) * (mCons("DNOM").Total + mCons("SEPD").Total + mCons("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (mPorcSAR / 100)
            End If
            mCons("PROPV").Total = mImporte
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the 2% payroll tax, its base and the IETU base by scanning every concept against
    ''' comma-separated key lists in gPARAMS02.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_CONCEPTO
            Dim mClave As String

            ' Resetting first lets the routine run again in the same calculation without adding to
            ' old totals.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each mcon In mCONCEPTOS
                ' The trailing comma stops a key from matching inside a longer key that begins
                ' with it in the list.
                mClave = mcon.Clave.Trim & ","
                ' InStr returns 0 when absent and a position otherwise; combined with And, any
                ' found position counts as true alongside the Boolean tests.
                If InStr(gPARAMS02.Conceptos2pSn, mClave) _
                   And mcon.TipoConcepto.Trim = "P" _
                   And mcon.Total <> 0 _
                   And mcon.Totaliza Then

                    ' The tax adds each qualifying perception times the parameter rate, while B2%N
                    ' collects the untaxed base.
                    mCONCEPTOS("2%SN").Total += mcon.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mcon.Total
                End If

                ' As in the 2% test, the key is matched with its trailing comma, but the type,
                ' zero and Totaliza filters do not apply.
                If InStr(gPARAMS02.ConceptosIETU & ",", mClave) Then
                    mCONCEPTOS("BIETU").Total += mcon.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Sums perception totals into PERC, counting only concepts marked Totaliza, and separately
    ''' sums adjustment-class perceptions into NOGR whatever their Totaliza flag.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_CONCEPTO
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each mCON In mCONCEPTOS
                If mCON.TipoConcepto.Trim = "P" And mCON.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCON.Total
                End If
                If (mCON.TipoConcepto.Trim = "P" And mCON.ClaseCon.Trim = "AJUSTE") Then mCONCEPTOS("NOGR").Total += mCON.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums deduction totals marked Totaliza into DEDU, starting from 0 so a rerun does not double
    ''' it.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each mCON In mCONCEPTOS
                If mCON.TipoConcepto.Trim = "D" And mCON.Totaliza Then mCONCEPTOS("DEDU").Total += mCON.Total
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU; a negative net becomes an overdraft in SGIRO, and the net goes
    ''' to the payment concept that matches the worker's payment type.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mVERDADERO As Double
            Dim mSobreGiro As Double
            Dim mCLAVE_SOBRE_GIRO As Integer

            mVERDADERO = mCON("PERC").Total - mCON("DEDU").Total
            ' The overdraft record is created only when there are deductions; with DEDU at 0,
            ' SGIRO keeps its previous total.
            If mCON("DEDU").Total <> 0 Then

                mCLAVE_SOBRE_GIRO = CLS_CONCEPTO.CreaSobreGiro(mTRA.Clave.Trim, mPER.SecuenciaActual, mVERDADERO, mPER.Clave.Trim)

                ' Example: PERC 1000 and DEDU 1200 give a net of -200, so SGIRO becomes 200.
                If mVERDADERO < 0 Then
                    mSobreGiro = mVERDADERO * (-1)
                    mCON("SGIRO").Total = mSobreGiro
                Else
                    mCON("SGIRO").Total = 0
                End If
            End If

            ' A captured SGIRO value replaces whatever was computed above.
            If mCON("SGIRO").Capturado Then mCON("SGIRO").Total = mCON("SGIRO").Cap1

            mCON("CHEQ").Total = 0
            mCON("TOTA").Total = 0
            mCON("TARJ").Total = 0

            ' The type is matched after trimming and upper-casing; any other type leaves all three
            ' payment concepts at 0, and the net is written as computed, even when negative.
            If UCase(mTrabajador.TipoPago.Trim) = "TARJETA" Then
                mCON("TARJ").Total = mVERDADERO
            ElseIf UCase(mTrabajador.TipoPago.Trim) = "CHEQUE" Then
                mCON("CHEQ").Total = mVERDADERO
            ElseIf UCase(mTrabajador.TipoPago.Trim) = "EFECTIVO" Then
                mCON("TOTA").Total = mVERDADERO
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes the three payment concepts so no card, cheque or cash amount is paid for this worker.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the taxable part of a concept (Total minus Exento) to one of three accumulators chosen
    ''' by its Reglamento code; other codes add nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' For every perception still at 0, takes the first nonzero captured value among Cap1, Cap2 and
    ''' Cap3, then clears Exento and sets Gravado to the total only when the class is exactly
    ''' "NORMAL" with no trimming.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCON As CLS_CONCEPTO
        Try
            For Each mCON In mCONCEPTOS
                If mCON.TipoConcepto.Trim.ToUpper = "P" And mCON.Total = 0 Then
                    '1ro. Parametro de percepcion En el Primer Filtro
                    If (mCON.Capturado = True) Then
                        If mCON.Cap1 <> 0 Then
                            mCON.Total = mCON.Cap1
                        ElseIf mCON.Cap2 <> 0 Then
                            mCON.Total = mCON.Cap2
                        ElseIf mCON.Cap3 <> 0 Then
                            mCON.Total = mCON.Cap3
                        Else
                            mCON.Total = 0
                        End If
                    End If
                    mCON.Exento = 0
                    mCON.Gravado = IIf(mCON.ClaseCon = "NORMAL", mCON.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try

    End Sub

End Class
