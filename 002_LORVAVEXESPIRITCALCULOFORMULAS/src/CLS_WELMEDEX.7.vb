' Payroll formulas for one worker and one period. Each function reads inputs from the concept
' collection's totals, from the rate tables in MOD_TABLAS and from the gPARAMS02 parameters, then
' writes its result into one or more concept totals by key. None of them returns a value. The
' functions share state only through those totals: the net-pay functions read PERC and DEDU, so
' the percepciones and deducciones functions must run earlier on the same collection. Each
' function catches its own exceptions, shows the message in a message box and returns without
' rethrowing, so totals it had not yet written keep their earlier values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the employer's IMSS provisions and writes PROIV, PROCV and PIMSP. It reads the
    ''' latest rate row for the period, then the worker's risk rate, then the day counts from DAUS
    ''' and DINCAP. Every provision is SueldoIntegrado (or a minimum-wage base) times a day count
    ''' times a percentage divided by 100. The results are assigned only at the end, so a failure
    ''' anywhere leaves all three totals unchanged.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cc As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            Dim PP As LORVAVEX.ESPIRIT.CLS_PERIODO
            PP = mPERIODO
            cc = mCONCEPTOS
            Dim rPROVISION_ENFERMEDAD_MATERNIDAD As Double
            Dim rPROVISION_EXCEDENTE As Double
            Dim rPROVISION_PRESTACION_DINERO As Double
            Dim rPROVISION_GASTOS_MEDICOS As Double
            Dim rPROVICION_RIESGO_TRABAJO As Double
            Dim rPROVICION_INV_VIDA As Double
            Dim rPROVISION_GUARDERIAS As Double
            Dim rPROVISION_INFONAVIT As Double
            Dim rPROVICION_GASTO_MEDICOS_PENSIONADOS As Double

            Dim dbPORCIMSS As DataRow()
            Dim rCUOTA_FIJA_PATRON As Double
            Dim rCUOTA_PATRON_PATRON As Double
            Dim rPRESTACION_DINERO_PATRON As Double
            Dim rPORCEN_GASTO_MEDICOS_PENSIONADOS_PATRON As Double
            Dim rINVALIDEZ_VIDA_PATRON As Double
            Dim rGUARDERIA_PATRON As Double
            Dim rRETIRO_PATRON As Double
            Dim rCREDITO_VIVIENDA_PATRON As Double
            Dim rRIESGO_TRABAJO_PATRON As Double
            Dim rSALARIO_MINIMO As Double
            Dim rVECES_SALARIO_MINIMO_BASE_SALARIO_MAYOR As Double
            Dim rVECES_SALARIO_MINIMO_BASE_SALARIO_MENOR As Double
            Dim rVECES_SALARIO_MINIMO_BASE_SALARIO_MINIMO As Double
            Dim rGEM_PENSIONADOS_ASEGURADO As Double
            Dim rGEM_PENSIONADOS_PATRON As Double

            rSALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            ' Both thresholds scale the minimum wage; with SalarioMinimoDf = 100 the upper base is
            ' 2500 and the lower base is 300.
            rVECES_SALARIO_MINIMO_BASE_SALARIO_MAYOR = rSALARIO_MINIMO * 25
            rVECES_SALARIO_MINIMO_BASE_SALARIO_MENOR = rSALARIO_MINIMO * 3

            ' Takes the newest rate row dated on or before the period's start date. With no row,
            ' every rate stays 0, so all provisions below come out 0.
            dbPORCIMSS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If dbPORCIMSS.Length > 0 Then
                With dbPORCIMSS(0)
                    rCUOTA_FIJA_PATRON = .Item("cfp")
                    rCUOTA_PATRON_PATRON = .Item("cpp")
                    rPRESTACION_DINERO_PATRON = .Item("pdp")
                    rPORCEN_GASTO_MEDICOS_PENSIONADOS_PATRON = .Item("crpp")
                    rINVALIDEZ_VIDA_PATRON = .Item("ivp")
                    rGUARDERIA_PATRON = .Item("guard")
                    rVECES_SALARIO_MINIMO_BASE_SALARIO_MINIMO = .Item("ivst")
                    ' Only these three fields fall back to 0 when null. A DBNull in cfp, cpp, pdp,
                    ' crpp, ivp, guard or ivst throws on conversion to Double, which jumps
                    ' straight to the message box with no totals written.
                    rRETIRO_PATRON = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                    rCREDITO_VIVIENDA_PATRON = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                    rGEM_PENSIONADOS_ASEGURADO = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)
                End With
            End If

            Dim rDiasDeIncapacidad, rDiasDeAusencia As Integer
            ' Assigning these totals to Integer variables makes the day counts whole numbers
            ' before they are subtracted from PP.Dias below.
            rDiasDeAusencia = cc("DAUS").Total
            rDiasDeIncapacidad = cc("DINCAP").Total

            ' The row array is reused for the employer registration table. The first row for the
            ' worker's key supplies the risk rate, and with no row that rate is 0, so
            ' rPROVICION_RIESGO_TRABAJO comes out 0.
            dbPORCIMSS = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave + "'")
            If dbPORCIMSS.Length > 0 Then
                With dbPORCIMSS(0)
                    rRIESGO_TRABAJO_PATRON = .Item("RIESGO_TRABAJO")
                End With
            Else
                rRIESGO_TRABAJO_PATRON = 0
            End If

            'PROVISION DE IMSS PATRON
            rPROVISION_ENFERMEDAD_MATERNIDAD = rSALARIO_MINIMO * (PP.Dias - rDiasDeIncapacidad) * (rCUOTA_FIJA_PATRON / 100)
            ' Only the part of SueldoIntegrado above three minimum wages is charged. With a salary
            ' of 500, a lower base of 300, 13 days and cpp 1.1, the result is 200 × 13 × 0.011 =
            ' 28.6. At or below the base it is 0.
            If mTRABAJADOR.SueldoIntegrado > rVECES_SALARIO_MINIMO_BASE_SALARIO_MENOR Then
                rPROVISION_EXCEDENTE = (mTRABAJADOR.SueldoIntegrado - rVECES_SALARIO_MINIMO_BASE_SALARIO_MENOR) * (PP.Dias - rDiasDeIncapacidad) * (rCUOTA_PATRON_PATRON / 100)
            Else
                rPROVISION_EXCEDENTE = 0
            End If
            rPROVISION_PRESTACION_DINERO = mTRABAJADOR.SueldoIntegrado * (PP.Dias - rDiasDeIncapacidad) * (rPRESTACION_DINERO_PATRON / 100)
            rPROVISION_GASTOS_MEDICOS = mTRABAJADOR.SueldoIntegrado * (PP.Dias - rDiasDeIncapacidad) * (rPORCEN_GASTO_MEDICOS_PENSIONADOS_PATRON / 100)
            ' From here on the day count subtracts absence days as well as incapacity days, unlike
            ' the four provisions above.
            rPROVICION_RIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (PP.Dias - (rDiasDeIncapacidad + rDiasDeAusencia)) * (rRIESGO_TRABAJO_PATRON / 100)
            ' At or above 25 minimum wages the salary is capped: the base becomes minimum wage ×
            ' ivst instead of SueldoIntegrado. Below that threshold the worker's own salary is
            ' used.
            If mTRABAJADOR.SueldoIntegrado >= rVECES_SALARIO_MINIMO_BASE_SALARIO_MAYOR Then
                rPROVICION_INV_VIDA = rSALARIO_MINIMO * rVECES_SALARIO_MINIMO_BASE_SALARIO_MINIMO * (PP.Dias - (rDiasDeIncapacidad + rDiasDeAusencia)) * (rINVALIDEZ_VIDA_PATRON / 100)
            Else
                rPROVICION_INV_VIDA = mTRABAJADOR.SueldoIntegrado * (PP.Dias - (rDiasDeIncapacidad + rDiasDeAusencia)) * (rINVALIDEZ_VIDA_PATRON / 100)
            End If

            rPROVISION_GUARDERIAS = mTRABAJADOR.SueldoIntegrado * (PP.Dias - (rDiasDeIncapacidad + rDiasDeAusencia)) * (rGUARDERIA_PATRON / 100)
            ' The same cap applies to the INFONAVIT and pensioner provisions. The pensioner one
            ' counts DNOM + DPEND days instead of the period days minus absences.
            If mTRABAJADOR.SueldoIntegrado >= rVECES_SALARIO_MINIMO_BASE_SALARIO_MAYOR Then
                rPROVISION_INFONAVIT = rSALARIO_MINIMO * rVECES_SALARIO_MINIMO_BASE_SALARIO_MINIMO * (PP.Dias - (rDiasDeIncapacidad + rDiasDeAusencia)) * (rCREDITO_VIVIENDA_PATRON / 100)
                rPROVICION_GASTO_MEDICOS_PENSIONADOS = (rSALARIO_MINIMO * rVECES_SALARIO_MINIMO_BASE_SALARIO_MINIMO * (cc("DNOM").Total + cc("DPEND").Total) * (rGEM_PENSIONADOS_ASEGURADO / 100))
            Else
                rPROVISION_INFONAVIT = mTRABAJADOR.SueldoIntegrado * (PP.Dias - (rDiasDeIncapacidad + rDiasDeAusencia)) * (rCREDITO_VIVIENDA_PATRON / 100)
                rPROVICION_GASTO_MEDICOS_PENSIONADOS = (mTRABAJADOR.SueldoIntegrado * (cc("DNOM").Total + cc("DPEND").Total) * (rGEM_PENSIONADOS_ASEGURADO / 100))
            End If

            ' PROIV and PROCV receive their own parts, and the same two amounts are also included
            ' in the PIMSP sum.
            cc("PROIV").Total = rPROVICION_INV_VIDA
            cc("PROCV").Total = rPROVISION_INFONAVIT
            cc("PIMSP").Total = rPROVISION_ENFERMEDAD_MATERNIDAD + _
                rPROVISION_EXCEDENTE + rPROVISION_PRESTACION_DINERO + _
                rPROVISION_GASTOS_MEDICOS + rPROVICION_RIESGO_TRABAJO + _
                rPROVICION_INV_VIDA + rPROVISION_GUARDERIAS + _
                rPROVISION_INFONAVIT
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes PINFP as SueldoIntegrado × (period days − DAUS days) × 0.05. For example, 400 × (15 −
    ''' 1) × 0.05 = 280.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TT As CLS_TRABAJADORc
            TT = mTRABAJADOR
            Dim cc As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            cc = mCONCEPTOS
            Dim rDiasDeAusencia As Integer
            rDiasDeAusencia = cc("DAUS").Total
            cc("PINFP").Total = TT.SueldoIntegrado * (mPERIODO.Dias - rDiasDeAusencia) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes PROAG as the aguinaldo days from the integration table prorated over 365 days. The
    ''' result scales with the DNOM + DPEND days and the daily salary.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cc As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            cc = mCONCEPTOS
            Dim dbTIPOSINTEGRACION As System.Data.DataRow()
            Dim rDiasAguinaldo As Integer
            Dim rProvisionVacaciones As Double
            Dim rAntiguedad As Integer
            ' Full years worked up to the period's final date, plus 1 so the first year is 1.
            ' Hired in December with the period ending the next January gives 1.
            rAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Looks up the row for the worker's trimmed TipoTrabajador and seniority year. The
            ' year is put in quotes and compared as text. With no matching row,
            ' rProvisionVacaciones stays 0 and PROAG is set to 0.
            dbTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & rAntiguedad & "'")

            If dbTIPOSINTEGRACION.Length > 0 Then
                rDiasAguinaldo = dbTIPOSINTEGRACION(0).Item("dias_aguinaldo")
                ' With 15 aguinaldo days, DNOM + DPEND = 15 and SueldoDiario 300, this gives 15 /
                ' 365 × 15 × 300 ≈ 184.93.
                rProvisionVacaciones = rDiasAguinaldo / 365 * (cc("DNOM").Total + cc("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            cc("PROAG").Total = rProvisionVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_ but writes the result to
    ''' AGUI. If no table row matches, AGUI is set to 0.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cc As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            cc = mCONCEPTOS
            Dim rDiasAguinaldo As Integer
            Dim rProvisionVacaciones As Double
            Dim rAntiguedad As Integer
            Dim dbTIPOSINTEGRACION As System.Data.DataRow()
            rAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dbTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & rAntiguedad & "'")

            If dbTIPOSINTEGRACION.Length > 0 Then
                rDiasAguinaldo = dbTIPOSINTEGRACION(0).Item("dias_aguinaldo")
                rProvisionVacaciones = rDiasAguinaldo / 365 * (cc("DNOM").Total + cc("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            cc("AGUI").Total = rProvisionVacaciones
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same prorating as the aguinaldo provision, but takes dias_vacaciones from the matching row
    ''' and writes PVAC. With 12 days, 15 paid days and a daily salary of 300, this gives 12 / 365 ×
    ''' 15 × 300 ≈ 147.95.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cc As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            cc = mCONCEPTOS
            Dim rDiasDeVacaciones As Integer
            Dim rProvisionVacaciones As Double
            Dim rAntiguedad As Integer
            Dim dbTIPOSINTEGRACION As System.Data.DataRow()
            rAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dbTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & rAntiguedad & "'")

            If dbTIPOSINTEGRACION.Length > 0 Then
                rDiasDeVacaciones = dbTIPOSINTEGRACION(0).Item("dias_vacaciones")
                rProvisionVacaciones = rDiasDeVacaciones / 365 * (cc("DNOM").Total + cc("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            cc("PVAC").Total = rProvisionVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies porcentaje_prima to the vacation provision. With 12 vacation days, 15 paid days, a
    ''' daily salary of 300 and a 25 percent prima, this gives about 147.95 × 0.25 ≈ 36.99. With no
    ''' matching row, PROPV is set to 0.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cc As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            cc = mCONCEPTOS
            Dim rDiasDeVacaciones As Integer
            Dim rPorcentajeDePrimas As Double
            Dim rProvisionPrimaVacaciones As Double
            Dim rAntiguedad As Integer
            Dim dbTIPOSINTEGRACION As System.Data.DataRow()
            rAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dbTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & rAntiguedad & "'")

            If dbTIPOSINTEGRACION.Length > 0 Then
                rDiasDeVacaciones = dbTIPOSINTEGRACION(0).Item("dias_vacaciones")
                rPorcentajeDePrimas = dbTIPOSINTEGRACION(0).Item("porcentaje_prima")
                rProvisionPrimaVacaciones = rDiasDeVacaciones / 365 * (cc("DNOM").Total + cc("DPEND").Total) * mTRABAJADOR.SueldoDiario * (rPorcentajeDePrimas / 100)
            End If
            cc("PROPV").Total = rProvisionPrimaVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes SAR as SueldoIntegrado × (period days − DAUS days) × 0.02. For example, 400 × 14 ×
    ''' 0.02 = 112.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cc As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            cc = mCONCEPTOS
            Dim rDiasDeAusencia As Integer
            Dim rProvisionSar As Double

            rDiasDeAusencia = cc("DAUS").Total
            rProvisionSar = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - rDiasDeAusencia) * 0.02
            cc("SAR").Total = rProvisionSar
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PERC is reset before summing, so rerunning the formula on the same collection does not add
    ''' on top of an earlier result. Only concepts of type "P" (after trimming) with Totaliza set
    ''' are added.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0
            For Each CCCX As LORVAVEX.ESPIRIT.CLS_CONCEPTO In mCONCEPTOS
                If CCCX.TipoConcepto.Trim = "P" And CCCX.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += CCCX.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the percepciones sum for type "D" concepts and writes DEDU. It must run before any
    ''' net-pay function reads DEDU.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each CCCX As LORVAVEX.ESPIRIT.CLS_CONCEPTO In mCONCEPTOS
                If CCCX.TipoConcepto.Trim = "D" And CCCX.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += CCCX.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU. It goes to CHEQ for card or cheque payment and to TOTA for cash,
    ''' and the other total is zeroed. TipoPago is compared trimmed and upper-cased, and any other
    ''' value leaves both totals untouched.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cc As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            cc = mCONCEPTOS
            Dim rTotalemision As Double
            rTotalemision = cc("PERC").Total - cc("DEDU").Total
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                cc("CHEQ").Total = rTotalemision
                cc("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                cc("TOTA").Total = rTotalemision
                cc("CHEQ").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_ but first handles a negative net amount. When DEDU is
    ''' nonzero, it calls CreaSobreGiro with the net amount and sets SGIRO.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cc As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
            Dim TT As CLS_TRABAJADORc
            Dim PP As LORVAVEX.ESPIRIT.CLS_PERIODO
            cc = mCONCEPTOS
            TT = mTRABAJADOR
            PP = mPERIODO
            Dim rimporteASobregiro, rTotalemision As Double
            Dim CVESG As Integer
            rTotalemision = cc("PERC").Total - cc("DEDU").Total

            ' When DEDU is 0, SGIRO keeps whatever total it already had. When DEDU is nonzero, a
            ' negative net is stored as a positive SGIRO; for example, PERC 1000 and DEDU 1200
            ' give SGIRO = 200.
            If cc("DEDU").Total <> 0 Then
                CVESG = LORVAVEX.ESPIRIT.CLS_CONCEPTO.CreaSobreGiro(TT.Clave.Trim, PP.SecuenciaActual, rTotalemision, PP.Clave.Trim) 'Obtenemos la clave del concepto sobre giro
                If rTotalemision < 0 Then
                    rimporteASobregiro = rTotalemision * -1
                    cc("SGIRO").Total = rimporteASobregiro
                Else
                    cc("SGIRO").Total = 0
                End If
            End If

            ' The net amount routed to CHEQ or TOTA is still the raw PERC − DEDU, so it can be
            ' negative when SGIRO is set.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                cc("CHEQ").Total = rTotalemision
                cc("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                cc("TOTA").Total = rTotalemision
                cc("CHEQ").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for card or cheque payment, writes CHEQ1 as PERC minus the totals of concepts 51, 59,
    ''' 65 and REDO. For cash, CHEQ1 keeps its previous total.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim cc As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
                cc = mCONCEPTOS
                cc("CHEQ1").Total = cc("PERC").Total - (cc("51").Total + cc("59").Total + cc("65").Total + cc("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for cash payment, writes TOTA as PERC − DEDU. For other payment types it leaves TOTA
    ''' and CHEQ untouched, unlike the nomina electronica functions.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim cc As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
                cc = mCONCEPTOS
                cc("TOTA").Total = cc("PERC").Total - cc("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the Exento amount of every concept in the collection, whatever its type or Totaliza
    ''' flag. EXEN is overwritten rather than accumulated.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rEXENTOS As Double
            rEXENTOS = 0
            For Each CCCX As LORVAVEX.ESPIRIT.CLS_CONCEPTO In mCONCEPTOS
                rEXENTOS += CCCX.Exento
            Next
            mCONCEPTOS("EXEN").Total = rEXENTOS
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits the taxed amounts by each concept's Reglamento value into three totals: 80 goes to
    ''' PGR1, 86 to PGR2 and 79 to PGR3. Concepts with any other Reglamento are ignored, and all
    ''' three totals are overwritten even when they come out 0.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rZORRO_VIVARACHO As Double = 0
            Dim rRETIRO As Double = 0
            Dim rPRIMA_ANTIGUEDAD As Double = 0
            For Each CCCX As LORVAVEX.ESPIRIT.CLS_CONCEPTO In mCONCEPTOS
                Select Case CCCX.Reglamento
                    Case 80
                        rZORRO_VIVARACHO += CCCX.Gravado
                    Case 86
                        rRETIRO += CCCX.Gravado
                    Case 79
                        rPRIMA_ANTIGUEDAD += CCCX.Gravado
                End Select
            Next

            mCONCEPTOS("PGR1").Total = rZORRO_VIVARACHO
            mCONCEPTOS("PGR2").Total = rRETIRO
            mCONCEPTOS("PGR3").Total = rPRIMA_ANTIGUEDAD

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds three totals from comma-separated concept lists in gPARAMS02: the 2% SN amount, its
    ''' base B2%N, and BIETU. All three are reset first so that repeated runs do not accumulate.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each CCCX As LORVAVEX.ESPIRIT.CLS_CONCEPTO In mCONCEPTOS
                Dim rCADENAINS As String
                ' The key and the list (spaces removed) are both wrapped in commas, so a key
                ' matches only as a whole entry: "1" does not match "10" or "11", and the last
                ' entry needs no comma of its own.
                rCADENAINS = "," & CCCX.Clave.Trim & ","
                ' InStr returns the match position, or 0 when there is no match, and the And
                ' operators here work bitwise. The True comparisons (-1) keep the position, so the
                ' test passes only when all four conditions hold. The rate is used as a direct
                ' multiplier, not divided by 100; a factor of 0.02 on a 1000 total adds 20.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", rCADENAINS) And CCCX.TipoConcepto.Trim = "P" And CCCX.Total <> 0 And CCCX.Totaliza = True Then
                    mCONCEPTOS("2%SN").Total += CCCX.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += CCCX.Total
                End If
                ' Type, Totaliza and zero totals are not checked here.
                ' Any concept whose key is a whole entry of the list is added to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & CCCX.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += CCCX.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

End Class
