' Computes payroll provision, total and payment concepts for one worker and one period, each
' function reading and writing the Total of entries in a shared concept collection keyed by
' concept code. Rates and day counts come from global tables and parameters: dbPORCIMSS,
' gdtREgPATRONALES, dbTIPOSINTEGRACION and gPARAMS02. The functions depend on call order: PERC and
' DEDU must be filled before the CHEQ, CHEQ1 and TOTA functions read them, and EXEN, PGR1 and the
' two-percent function sum over whatever totals the other concepts already hold. Every function
' catches its own exceptions, shows the message in a message box and returns, so totals written
' before a failure stay in place.
Imports System.Windows.Forms

Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills PROIV, PROCV and PIMSP from the integrated daily salary, the minimum wage, the
    ''' period's days and the worker's incapacity (DINCAP) and absence (DAUS) days, using percentage
    ''' rates read from dbPORCIMSS and the worker's work-risk rate.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim EstePeriodo As CLS_PERIODO = mPERIODO
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SubTotal As Double
            Dim dDAU As Integer
            Dim dINCAPACIDAD As Integer
            Dim CFP As Double
            Dim CPP As Double
            Dim CRPP As Double
            Dim IVP As Double
            Dim CVP As Double
            Dim GUARD As Double
            Dim Retiro As Double
            Dim PDP As Double
            Dim APINF As Double
            Dim IVST As Double
            Dim datP() As DataRow
            Dim datT() As DataRow
            Dim dat As DataRow
            Dim SalMin As Double
            Dim SMGVDF As Double
            Dim SMX3VDF As Double
            Dim RIESGO_TRABAJO As Double
            Dim DimssF As Double
            Dim DimssE As Double
            Dim DimssC As Double
            Dim DimssGM As Double
            Dim DimssRT As Double
            Dim PROIV As Double
            Dim DimssGUARD As Double
            Dim PROCV As Double
            Dim PROAPINF As Double

            ' SMGVDF is 25 minimum wages and caps the salary base of PROIV, PROCV and PROAPINF;
            ' SMX3VDF is 3 minimum wages and is the floor for the excess quota. With SalMin 100
            ' they are 2500 and 300.
            SalMin = gPARAMS02.SalarioMinimoDf
            SMGVDF = SalMin * 25
            SMX3VDF = SalMin * 3

            ' Rates come from the newest row whose FECHA is on or before the period's start
            ' date. With no such row, every rate stays 0 and every component except work risk
            ' comes out 0.
            datP = dbPORCIMSS.Select("FECHA<=#" & EstePeriodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If datP.Length > 0 Then
                dat = datP(0)
                CFP = dat.Item("cfp") 'cuota fija
                CPP = dat.Item("cpp") 'cuota p/exedente
                PDP = dat.Item("pdp") 'prest. dinero
                CRPP = dat.Item("crpp") 'gto. med. pen.
                IVP = dat.Item("ivp") 'inv y vida patro
                GUARD = dat.Item("guard") 'guarderias
                IVST = dat.Item("ivst")
                ' Only retiro, cvp and APINF are checked for DBNull here. A DBNull in the other
                ' rate columns makes the conversion throw, and the catch below leaves PROIV, PROCV
                ' and PIMSP unchanged.
                Retiro = IIf(Not IsDBNull(dat.Item("retiro")), dat.Item("retiro"), 0)
                CVP = IIf(Not IsDBNull(dat.Item("cvp")), dat.Item("cvp"), 0)
                APINF = IIf(Not IsDBNull(dat.Item("APINF")), dat.Item("APINF"), 0)
            End If

            ' Both day counts are Totals converted to Integer, so a fractional day count is
            ' rounded before it is used.
            dDAU = mCOLLECTION("DAUS").Total
            dINCAPACIDAD = mCOLLECTION("DINCAP").Total


            '*************** OBTIENE RIESGO DE TRABAJO DE LA TABLA DE EMPRESAS  ***************
            datT = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' Only the first matching row is used. With no row for the worker, the work-risk
            ' component is 0.
            If datT.Length > 0 Then
                dat = datT(0)
                RIESGO_TRABAJO = dat.Item("RIESGO_TRABAJO")
            Else
                RIESGO_TRABAJO = 0
            End If

            ' The fixed quota is charged on the minimum wage, not the worker's salary, over the
            ' period's days less incapacity days. With SalMin 100, Dias 15, 2 incapacity days and
            ' CFP 20, it is 100 × 13 × 0.20 = 260.
            DimssF = SalMin * (EstePeriodo.Dias - dINCAPACIDAD) * (CFP / 100)
            ' Only the part of the integrated salary above three minimum wages is charged. With a
            ' salary of 400, SMX3VDF 300, 13 days and CPP 1.1, it is 100 × 13 × 0.011 = 14.3.
            If mTRABAJADOR.SueldoIntegrado > SMX3VDF Then
                DimssE = (mTRABAJADOR.SueldoIntegrado - SMX3VDF) * (EstePeriodo.Dias - dINCAPACIDAD) * (CPP / 100)
            Else
                DimssE = 0
            End If
            DimssC = mTRABAJADOR.SueldoIntegrado * (EstePeriodo.Dias - dINCAPACIDAD) * (PDP / 100)
            DimssGM = mTRABAJADOR.SueldoIntegrado * (EstePeriodo.Dias - dINCAPACIDAD) * (CRPP / 100)
            ' Unlike the four components above, work risk, PROIV, the day-care component and PROCV
            ' also subtract absence days. With a salary of 400, 15 days, 2 incapacity days, 1
            ' absence day and a risk of 0.5, it is 400 × 12 × 0.005 = 24.
            DimssRT = mTRABAJADOR.SueldoIntegrado * (EstePeriodo.Dias - (dINCAPACIDAD + dDAU)) * (RIESGO_TRABAJO / 100)
            ' At or above 25 minimum wages, the base becomes SalMin × IVST instead of the
            ' integrated salary. The comparison is >=, so a salary exactly at the cap already uses
            ' the capped base.
            If mTRABAJADOR.SueldoIntegrado >= SMGVDF Then
                PROIV = SalMin * Ivst * (EstePeriodo.Dias - (dINCAPACIDAD + dDAU)) * (IVP / 100)
            Else
                PROIV = (mTRABAJADOR.SueldoIntegrado * (EstePeriodo.Dias - (dINCAPACIDAD + dDAU)) * (IVP / 100))
            End If
            DimssGUARD = mTRABAJADOR.SueldoIntegrado * (EstePeriodo.Dias - (dINCAPACIDAD + dDAU)) * (GUARD / 100)
            If mTRABAJADOR.SueldoIntegrado >= SMGVDF Then
                PROCV = SalMin * Ivst * (EstePeriodo.Dias - (dINCAPACIDAD + dDAU)) * (CVP / 100)
                ' PROAPINF counts the days in DNOM plus DPEND rather than the period's days less
                ' absences. It is computed but is not written to any concept and is not part of
                ' PIMSP.
                PROAPINF = SalMin * Ivst * (mCOLLECTION("DNOM").Total + mCOLLECTION("DPEND").Total) * (APINF / 100)
            Else
                PROCV = (mTRABAJADOR.SueldoIntegrado * (EstePeriodo.Dias - (dINCAPACIDAD + dDAU)) * (CVP / 100))
                PROAPINF = (mTRABAJADOR.SueldoIntegrado * (mCOLLECTION("DNOM").Total + mCOLLECTION("DPEND").Total) * (APINF / 100))
            End If
            mCOLLECTION("PROIV").Total = PROIV
            mCOLLECTION("PROCV").Total = PROCV
            ' PIMSP is the sum of eight components; PROIV and PROCV are also stored on their own
            ' in the lines above.
            mCOLLECTION("PIMSP").Total = (DimssF + DimssE +
            DimssC + DimssGM + DimssRT + PROIV + DimssGUARD + PROCV)

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim ETrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dDAU As Integer

            dDAU = mCOLLECTION("DAUS").Total
            ' The provision is 5% of the integrated salary over the period's days less absences.
            ' With a salary of 400, 15 days and 1 absence day, it is 400 × 14 × 0.05 = 280.
            mCOLLECTION("PINFP").Total = ETrabajador.SueldoIntegrado * (mPERIODO.Dias - dDAU) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer
            Dim dias_aguinaldo As Integer
            Dim diario As Double
            Dim datT() As DataRow
            Dim dat As DataRow

            'Antigüedad
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            ' Seniority is the completed years of service plus one. A hire in December with the
            ' period ending the next January has 0 completed years, so seniority is 1. With no row
            ' for this worker type and seniority, the provision is 0.
            datT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If datT.Length > 0 Then
                dat = datT(0)
                dias_aguinaldo = dat.Item("dias_aguinaldo")
                ' The yearly bonus days are spread over 365 and multiplied by the paid days (DNOM
                ' + DPEND) and the plain daily salary, not the integrated one. With 15 bonus days,
                ' 15 paid days and 200 a day, it is 15/365 × 15 × 200 ≈ 123.29.
                diario = (dias_aguinaldo / 365) * (mCOLLECTION("DNOM").Total + mCOLLECTION("DPEND").Total) * mTRABAJADOR.SueldoDiario
            Else
                diario = 0
            End If

            mCOLLECTION("PROAG").Total = diario
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup and formula as the PROAG function, but stores the result in AGUI.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer
            Dim dias_aguinaldo As Integer
            Dim diario As Double
            Dim datT() As DataRow
            Dim dat As DataRow

            'Antigüedad
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The seniority is compared as a quoted string in the filter, and the worker type is
            ' trimmed first. The first row found is used, and with none the result is 0.
            datT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If datT.Length > 0 Then
                dat = datT(0)
                dias_aguinaldo = dat.Item("dias_aguinaldo")
                diario = (dias_aguinaldo / 365) * (mCOLLECTION("DNOM").Total + mCOLLECTION("DPEND").Total) * mTRABAJADOR.SueldoDiario
            Else
                diario = 0
            End If

            mCOLLECTION("AGUI").Total = diario
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer
            Dim dias_vacaciones As Integer
            Dim diario As Double
            Dim datT() As DataRow
            Dim dat As DataRow

            'Antigüedad
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            datT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If datT.Length > 0 Then
                dat = datT(0)
                dias_vacaciones = dat.Item("dias_vacaciones")
                ' Same proration as the bonus provision, but based on the vacation days from the
                ' same seniority row. With 6 days, 15 paid days and 200 a day, it is 6/365 × 15 ×
                ' 200 ≈ 49.32.
                diario = (dias_vacaciones / 365) * (mCOLLECTION("DNOM").Total + mCOLLECTION("DPEND").Total) * mTRABAJADOR.SueldoDiario
            Else
                diario = 0
            End If

            mCOLLECTION("PVAC").Total = diario

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer
            Dim dias_vacaciones As Integer
            Dim porcentaje As Double
            Dim diario As Double
            Dim datT() As DataRow
            Dim dat As DataRow

            'Antigüedad
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            datT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If datT.Length > 0 Then
                dat = datT(0)
                dias_vacaciones = dat.Item("dias_vacaciones")
                porcentaje = dat.Item("porcentaje_prima")
                ' The vacation proration is scaled by porcentaje_prima as a percent. With 6 days,
                ' 15 paid days, 200 a day and 25%, it is 6/365 × 15 × 200 × 0.25 ≈ 12.33.
                diario = (dias_vacaciones / 365) * (mCOLLECTION("DNOM").Total + mCOLLECTION("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje / 100)
            Else
                diario = 0
            End If
            mCOLLECTION("PROPV").Total = diario
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ETrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dDAU As Integer
            Dim Saldo As Double
            Dim SueldoDiario As Double
            Dim porcentaje As Double
            Dim totalD As Double

            dDAU = CInt(mCOLLECTION("DAUS").Total)
            ' The provision is 2% of the integrated salary over the period's days less absences.
            ' With a salary of 400, 15 days and 1 absence day, it is 400 × 14 × 0.02 = 112.
            Saldo = ETrabajador.SueldoIntegrado * (mPERIODO.Dias - dDAU) * 0.02

            mCOLLECTION("SAR").Total = Saldo
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim EstePeriodo As CLS_PERIODO = mPERIODO
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim kCONCEPTO As CLS_CONCEPTO

            ' PERC is reset before summing, so repeated calls do not accumulate. Only concepts
            ' whose trimmed type is "P" and whose Totaliza flag is set are added.
            mCOLLECTION("PERC").Total = 0

            For Each kCONCEPTO In mCOLLECTION
                If kCONCEPTO.TipoConcepto.Trim = "P" And kCONCEPTO.Totaliza Then
                    mCOLLECTION("PERC").Total += kCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the PERC function for deductions: DEDU is reset to 0, then the Totals of concepts
    ''' whose type is "D" and whose Totaliza flag is set are added.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim EstePeriodo As CLS_PERIODO = mPERIODO
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim kCONCEPTO As CLS_CONCEPTO

            mCOLLECTION("DEDU").Total = 0

            For Each kCONCEPTO In mCOLLECTION
                If kCONCEPTO.TipoConcepto.Trim = "D" And kCONCEPTO.Totaliza Then
                    mCOLLECTION("DEDU").Total += kCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim KTOTA As Double

            KTOTA = (mCOLLECTION("PERC").Total - mCOLLECTION("DEDU").Total)
            ' The payment type is trimmed and upper-cased. Card and cheque put the net (PERC minus
            ' DEDU) into CHEQ, and cash puts it into TOTA, zeroing the other concept. Any other
            ' payment type leaves both concepts as they were.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCOLLECTION("CHEQ").Total = KTOTA
                mCOLLECTION("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                mCOLLECTION("TOTA").Total = KTOTA
                mCOLLECTION("CHEQ").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim KTOTA As Double
            Dim idSgiro As Integer
            Dim AMTO_SGIRO As Double
            Dim ETrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim EPeriodo As CLS_PERIODO = mPERIODO

            KTOTA = (mCOLLECTION("PERC").Total - mCOLLECTION("DEDU").Total)

            ' The overdraft step runs only when DEDU is nonzero. It passes the signed net, which
            ' can be negative, to CreaSobreGiro along with the worker key, the period's current
            ' sequence and the period key.
            If mCOLLECTION("DEDU").Total <> 0 Then
                idSgiro = CLS_CONCEPTO.CreaSobreGiro(ETrabajador.Clave.Trim(), EPeriodo.SecuenciaActual, KTOTA, EPeriodo.Clave.Trim())
                ' SGIRO holds the shortfall as a positive amount: a net of −50 stores 50, and a
                ' net of zero or more stores 0. When DEDU is 0, SGIRO is not touched.
                If KTOTA < 0 Then
                    AMTO_SGIRO = KTOTA * -1
                    mCOLLECTION("SGIRO").Total = AMTO_SGIRO
                Else
                    mCOLLECTION("SGIRO").Total = 0
                End If
            End If

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCOLLECTION("CHEQ").Total = KTOTA
                mCOLLECTION("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                mCOLLECTION("TOTA").Total = KTOTA
                mCOLLECTION("CHEQ").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCOLLECTION = mCONCEPTOS
                ' For card or cheque payment, CHEQ1 is PERC less concepts 51, 59, 65 and REDO
                ' rather than less DEDU. For other payment types it is left unchanged.
                mCOLLECTION("CHEQ1").Total = mCOLLECTION("PERC").Total - (mCOLLECTION("51").Total + mCOLLECTION("59").Total + mCOLLECTION("65").Total + mCOLLECTION("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS
            ' Only cash payment sets TOTA here; for any other payment type TOTA keeps its previous
            ' value.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                mCOLLECTION = mCONCEPTOS
                mCOLLECTION("TOTA").Total = mCOLLECTION("PERC").Total - mCOLLECTION("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim KDIAS As Double
            Dim kCONCEPTO As CLS_CONCEPTO

            KDIAS = 0

            ' Adds the Exento amount of every concept in the collection, regardless of type or
            ' Totaliza, and stores the sum in EXEN.
            For Each kCONCEPTO In mCOLLECTION
                KDIAS += kCONCEPTO.Exento
            Next

            mCOLLECTION("EXEN").Total = KDIAS

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim KGRAV1 As Double
            Dim KGRAV2 As Double
            Dim KGRAV3 As Double
            Dim kCONCEPTO As CLS_CONCEPTO

            KGRAV1 = 0
            KGRAV2 = 0
            KGRAV3 = 0

            For Each kCONCEPTO In mCOLLECTION
                ' Taxable amounts are grouped by Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to
                ' PGR3. Concepts with any other value are skipped, and all three totals are
                ' rebuilt from zero on each call.
                Select Case kCONCEPTO.Reglamento
                    Case 80
                        KGRAV1 += kCONCEPTO.Gravado
                    Case 86
                        KGRAV2 += kCONCEPTO.Gravado
                    Case 79
                        KGRAV3 += kCONCEPTO.Gravado
                End Select
            Next

            mCOLLECTION("PGR1").Total = KGRAV1
            mCOLLECTION("PGR2").Total = KGRAV2
            mCOLLECTION("PGR3").Total = KGRAV3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION As CLS_COLLECTION_CONCEPTOS
            Dim kCONCEPTO As CLS_CONCEPTO
            Dim clave As String

            mCOLLECTION = mCONCEPTOS
            ' All three totals are reset first, so each call rebuilds them from the current
            ' concept totals.
            mCOLLECTION("2%SN").Total = 0
            mCOLLECTION("B2%N").Total = 0
            mCOLLECTION("BIETU").Total = 0

            For Each kCONCEPTO In mCOLLECTION
                ' The key wrapped in commas is searched for in the list, also wrapped in commas
                ' with its spaces removed, so only a whole key matches: "1" does not match "10",
                ' and the last entry needs no comma of its own.
                clave = kCONCEPTO.Clave.Trim & ","
                ' Because And is not AndAlso, all four tests are evaluated for every concept.
                ' InStr returns the match position, and any nonzero position counts as True.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & clave) And kCONCEPTO.TipoConcepto.Trim = "P" And kCONCEPTO.Total <> 0 And kCONCEPTO.Totaliza Then
                    ' The parameter is applied as a plain factor, not divided by 100. With a
                    ' concept total of 1000 and a factor of 0.02, 20 is added to 2%SN and 1000 is
                    ' added to B2%N.
                    mCOLLECTION("2%SN").Total += (kCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCOLLECTION("B2%N").Total += kCONCEPTO.Total
                End If
                'Acumula los conceptos que considera Ietu
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & kCONCEPTO.Clave.Trim() & ",") Then
                    ' The key is matched whole, as above, but this test checks neither type,
                    ' Totaliza nor a zero total, so any concept listed in ConceptosIETU is added to
                    ' BIETU.
                    mCOLLECTION("BIETU").Total += kCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
End Class
