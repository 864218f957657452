' Payroll formula routines that each take a worker, a period and a collection of concepts keyed by
' code, compute a figure and write it into the Total of one or more concepts in that collection.
' The collection is the state they share: absence and day counters (DAUS, DINCAP, DVIG and others)
' feed the provision formulas, and the PERC and DEDU sums feed the pay-method routines, so the
' summing routines must run after the concepts they read have been filled. Rate and entitlement
' figures come from shared tables (dbPORCIMSS, gdtREgPATRONALES, dbTIPOSINTEGRACION) and from
' gPARAMS02. Every routine returns Nothing and shows any exception in a message box instead of
' raising it, so totals written before the failure stay written and the caller carries on.
#Region "IMPORTS"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_CALCULO
Imports System.Data.OleDb
Imports System.Math

#End Region

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO

#Region "COMPLEMENTOS AUSENTISMOS"

    ''' <summary>
    ''' Counts absence rows of type 'PE' whose date falls inside the period, both ends included, and
    ''' stores the count in DPE. Each row counts as one day, so two rows on the same date count
    ''' twice. When GetAusentismos returns Nothing, NoDias keeps its default of 0 and DPE is set to
    ''' 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dtAUS As DataTable
            Dim NoDias As Integer

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & mPERIODO.FechaInicial & "   FechaFinal : " & mPERIODO.FechaFinal)
                        dtAUS = mTRABAJADOR.GetAusentismos
                        If Not dtAUS Is Nothing Then
                            Dim sql As String
                            Dim filas() As DataRow

                            ' The # delimiters make these date literals in DataTable filter
                            ' syntax, written month first. Example: a period from 01/01 to 01/15
                            ' with 'PE' rows on 01/03 and 01/15 matches both rows, so NoDias = 2.
                            sql = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                            filas = dtAUS.Select(sql)
                            NoDias = filas.Length
                        End If

                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & mPERIODO.FechaInicial & "   FechaFinal : " & mPERIODO.FechaFinal & "  total: " & NoDias)
                        ' Overwrites DPE on each call rather than adding to it.
                        mCONCEPTOS.Item("DPE").Total = NoDias
                    End With
                End With
            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Copies the worker's rest-day count straight into DDESC with no period
                    ' filtering.
                    .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
                End With
            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured value wins. If Cap1 is non-zero, or the Capturado flag is set,
                    ' Cap1 is used even when it is 0. Only when neither holds does the worker's
                    ' own DiasIncapacidad apply.
                    If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                    End If
                End With
            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "COMPLEMENTOS PROVISIONES"

    ''' <summary>
    ''' Builds the employer social-security provision from dated rate percentages, the worker's
    ''' integrated daily wage and the period's day counters. The result is stored in PIMSP, and two
    ''' of its parts are also stored in PROIV and PROCV. The day counters read here must already
    ''' have been computed for the period.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim cfp, cvp, apinf, cpp, pdp, crpp, ivp, ivst, retiro, guard, topeuma, topevsm As Double

                    Dim dataR() As DataRow
                    Dim dataRow As DataRow
                    Dim diasaus, diasincapacidad As Integer
                    Dim diasvigencia, mriesgo As Double
                    Dim cfp_topea, cpp_topea, pdp_retiro, crpp_gue, salario_topeado As Double
                    Dim iv_guard, iv_topea, cv_topea, anualdiasinc As Double

                    ' The UMA daily value drives the caps. Example: with a UMA of 100, the lower
                    ' threshold topeuma is 300 and the upper cap topevsm is 2500.
                    salario_topeado = gPARAMS02.UMA_Diario
                    topevsm = salario_topeado * 25
                    topeuma = salario_topeado * 3

                    ' Takes the most recent rate row dated on or before the period's start date
                    ' (FechaInicial). If no row qualifies, every rate stays 0 and every provision
                    ' below comes out 0.
                    dataR = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If dataR.Length > 0 Then
                        ' Only the first row is used. Because of the descending FECHA sort, that
                        ' is the latest rate set in force at the period start.
                        dataRow = dataR(0)
                        cfp = dataRow("cfp")
                        cpp = dataRow("cpp")
                        pdp = dataRow("pdp")
                        crpp = dataRow("crpp")
                        ivp = dataRow("ivp")
                        guard = dataRow("guard")
                        ivst = dataRow("ivst")
                        ' Only retiro, cvp and APINF fall back to 0 on a null value. The other
                        ' rate columns are assigned directly.
                        retiro = IIf(IsDBNull(dataRow("retiro")), 0, dataRow("retiro"))
                        cvp = IIf(IsDBNull(dataRow("cvp")), 0, dataRow("cvp"))
                        apinf = IIf(IsDBNull(dataRow("APINF")), 0, dataRow("APINF"))
                    End If

                    ' Assigning the Double total to an Integer rounds it to the nearest whole
                    ' number.
                    diasaus = .Item("DAUS").Total
                    ' Incapacity days combine three counters, and every branch below subtracts
                    ' them from the covered days.
                    diasincapacidad = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total
                    ' Covered days add up five counters. The fixed-fee, excess, cash-benefit and
                    ' pension parts subtract only incapacity days. The risk, disability, nursery
                    ' and retirement parts also subtract DAUS. Example: 15 covered days, 2
                    ' incapacity days and 1 absence give 13 days for the first group and 12 for
                    ' the second.
                    diasvigencia = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total

                    ' Reads the work-risk rate from the first employer-registration row for this
                    ' worker. With no row, mriesgo is 0 and the risk part comes out 0.
                    dataR = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If dataR.Length > 0 Then
                        dataRow = dataR(0)
                        mriesgo = dataRow("RIESGO_TRABAJO")
                    Else
                        mriesgo = 0
                    End If

                    ' PROVISION CUOTA FIJA PATRONAL 
                    cfp_topea = salario_topeado * (diasvigencia - diasincapacidad) * (cfp / 100)

                    'PROVISION CUOTA PATRONAL EXCEDENTE 
                    If mTRABAJADOR.SueldoIntegrado > topeuma Then
                        ' Only the part of the integrated wage above 3 UMA pays the excess fee.
                        ' Example: wage 500, UMA 100, 13 days and cpp 1.1 give (500 - 300) * 13 *
                        ' 0.011 = 28.6. A wage at or below 300 gives 0.
                        cpp_topea = (mTRABAJADOR.SueldoIntegrado - topeuma) * (diasvigencia - diasincapacidad) * (cpp / 100)
                    Else
                        cpp_topea = 0
                    End If

                    'PROVISION PRESTACIONES EN DINERO
                    pdp_retiro = mTRABAJADOR.SueldoIntegrado * (diasvigencia - diasincapacidad) * (pdp / 100)

                    ' PROVISION CUOTA RIESGOS PROFESIONALES Y PENSIONES
                    crpp_gue = mTRABAJADOR.SueldoIntegrado * (diasvigencia - diasincapacidad) * (crpp / 100)

                    'Provision riesgo de trabajo
                    iv_guard = mTRABAJADOR.SueldoIntegrado * (diasvigencia - (diasaus + diasincapacidad)) * (mriesgo / 100)

                    'PROVISION INVALIDEZ VIDA SOBRE SALARIO TOPEADO 
                    If mTRABAJADOR.SueldoIntegrado >= topevsm Then
                        ' When the integrated wage reaches 25 UMA, the base becomes the UMA times
                        ' the table's ivst factor instead of the wage. Below that, the wage itself
                        ' is the base.
                        iv_topea = salario_topeado * ivst * (diasvigencia - (diasaus + diasincapacidad)) * (ivp / 100)
                    Else
                        iv_topea = mTRABAJADOR.SueldoIntegrado * (diasvigencia - (diasaus + diasincapacidad)) * (ivp / 100)
                    End If

                    'provision guarderias 
                    guard = mTRABAJADOR.SueldoIntegrado * (diasvigencia - (diasaus + diasincapacidad)) * (guard / 100)

                    ' Uses the same 25 UMA test for the retirement part. anualdiasinc uses all
                    ' covered days without subtracting absences or incapacity.
                    If mTRABAJADOR.SueldoIntegrado >= topevsm Then
                        cv_topea = salario_topeado * ivst * (diasvigencia - (diasaus + diasincapacidad)) * (cvp / 100)
                        anualdiasinc = salario_topeado * ivst * diasvigencia * (apinf / 100)
                    Else
                        cv_topea = mTRABAJADOR.SueldoIntegrado * (diasvigencia - (diasaus + diasincapacidad)) * (cvp / 100)
                        anualdiasinc = mTRABAJADOR.SueldoIntegrado * diasvigencia * (apinf / 100)
                    End If

                    ' PROIV and PROCV receive the disability and retirement parts on their own,
                    ' and the same amounts are also included in PIMSP.
                    .Item("PROIV").Total = iv_topea
                    .Item("PROCV").Total = cv_topea
                    ' By this point guard holds the nursery amount, because it was overwritten
                    ' with wage * days * rate on the line above.
                    .Item("PIMSP").Total = cfp_topea + cpp_topea + pdp_retiro + crpp_gue + iv_guard + iv_topea + guard + cv_topea
                End With
            End With

            Return Nothing
        Catch ex As Exception
            ' If an error occurs before the three assignments above, PROIV, PROCV and PIMSP keep
            ' whatever values they had before this call.
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing provision: 5% of the integrated wage times covered days minus DAUS. Unlike the IMSS
    ''' formula, incapacity days are not subtracted. Example: wage 400, 15 covered days and 1
    ''' absence give 400 * 14 * 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim diasaus As Integer = .Item("DAUS").Total
                        Dim diasvigencia As Double = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total
                        .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (diasvigencia - (diasaus)) * (5 / 100)
                    End With
                End With
            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Christmas-bonus provision for the period: the bonus days for the worker's seniority, spread
    ''' over 365 days, times the paid days and the daily wage.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Completed years at the period end, plus 1.
                Dim antig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_aguinaldo As Integer
                Dim porprov2 As Double
                Dim filas2() As DataRow
                ' Looks up the row whose factor key matches the trimmed worker type and whose
                ' seniority matches antig. Example: 2 completed years give antig 3, so the row for
                ' year 3 is used.
                filas2 = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                If filas2.Length > 0 Then
                    dias_aguinaldo = filas2(0)("dias_aguinaldo")
                    ' Example: 15 bonus days, DNOM + DPEND + SEPD = 15 and a daily wage of 200
                    ' give 15 / 365 * 15 * 200 ≈ 123.29.
                    porprov2 = dias_aguinaldo / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If
                ' With no matching row, porprov2 keeps its default and PROAG is set to 0.
                .Item("PROAG").Total = porprov2
            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does the same seniority lookup and bonus computation as c_PROAG_PROVISION_AGUINALDO_, but
    ''' stores the result in AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim antig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_aguinaldo As Integer
                Dim porprov2 As Double
                Dim filas2() As DataRow
                filas2 = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                If filas2.Length > 0 Then
                    dias_aguinaldo = filas2(0)("dias_aguinaldo")
                    porprov2 = dias_aguinaldo / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If
                ' With no matching row, AGUI is set to 0.
                .Item("AGUI").Total = porprov2
            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    'tabla para vacaciones 
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Uses the same seniority and table row as the bonus provision, but takes the
                ' vacation-day column instead.
                Dim antig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_vacaciones As Integer
                Dim porprov2 As Double
                Dim filas2() As DataRow
                filas2 = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                If filas2.Length > 0 Then
                    dias_vacaciones = filas2(0)("dias_vacaciones")
                    ' Example: 12 vacation days, 15 paid days and a daily wage of 200 give 12 /
                    ' 365 * 15 * 200 ≈ 98.63. With no matching row, PVAC becomes 0.
                    porprov2 = dias_vacaciones / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = porprov2
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation-premium provision: the vacation provision scaled by the row's premium percentage.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim antig As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_vacaciones As Integer
                Dim porcentaje_prima As Double
                Dim porprov2 As Double
                Dim filas2() As DataRow
                filas2 = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                If filas2.Length > 0 Then
                    dias_vacaciones = filas2(0)("dias_vacaciones")
                    porcentaje_prima = filas2(0)("porcentaje_prima")
                    ' Example: 12 vacation days, 15 paid days, a daily wage of 200 and a 25%
                    ' premium give 12 / 365 * 15 * 200 * 0.25 ≈ 24.66.
                    porprov2 = dias_vacaciones / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
                End If
                .Item("PROPV").Total = porprov2
            End With

            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement-savings provision: 2% of the integrated wage times covered days minus DAUS.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim diasaus As Integer = .Item("DAUS").Total
                Dim diasvigencia As Double = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total
                ' Example: wage 400, 15 covered days and 1 absence give 400 * 14 * 0.02 = 112.
                Dim sar As Double = mTRABAJADOR.SueldoIntegrado * (diasvigencia - (diasaus)) * (2 / 100)

                .Item("SAR").Total = sar
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "COMPLEMENTOS PERCEPCIONES Y DEDUCCIONES"

    ''' <summary>
    ''' Rebuilds the earnings totals from scratch on every call. PERC adds every 'P' concept flagged
    ''' Totaliza. NOGR adds every 'P' concept of class AJUSTE whether or not it is flagged. A
    ''' concept that meets both tests counts in both sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The reset to 0 is needed so that repeated calls in one run do not pile up earlier
            ' sums.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each mCON As CLS_CONCEPTO In mCONCEPTOS
                If mCON.TipoConcepto.Trim = "P" And mCON.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += mCON.Total
                End If
                If mCON.TipoConcepto.Trim = "P" And mCON.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCON.Total
                End If
            Next
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums every 'D' concept flagged Totaliza into DEDU, after resetting DEDU to 0 so repeated
    ''' calls give the same result.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCON As CLS_CONCEPTO In mCONCEPTOS
                If mCON.TipoConcepto.Trim = "D" And mCON.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += mCON.Total
                End If
            Next
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must run first.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pagar As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three pay-method fields are cleared first, so only the one matching the
                ' worker's pay type carries the net amount. An unrecognised type leaves all three
                ' at 0.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The comparison ignores case and surrounding spaces, so " tarjeta" also matches
                ' TARJETA.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = pagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = pagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = pagar
                End If
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as c_CHEQ_NOMINA_ELECTRONICA_, with an overdraft step added first whenever DEDU
    ''' is non-zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim pagar As Double = .Item("PERC").Total - .Item("DEDU").Total
                If .Item("DEDU").Total <> 0 Then
                    ' Hands the worker key, the current sequence, the net amount (which may be
                    ' negative) and the period key to CreaSobreGiro.
                    Dim s As Integer = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, pagar, mPERIODO.Clave.Trim)
                    ' SGIRO records the size of a shortfall. Example: PERC 1000 and DEDU 1200 give
                    ' pagar = -200, so SGIRO becomes 200. When DEDU is 0, SGIRO is not touched at
                    ' all.
                    If pagar < 0 Then
                        Dim hh As Double = pagar * -1
                        .Item("SGIRO").Total = hh
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The negative net is still written as-is to the chosen pay field. In the example
                ' above, a card payer's TARJ becomes -200.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = pagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = pagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = pagar
                End If
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card and cheque payers get CHEQ1. For any other pay type, CHEQ1 keeps its
            ' previous value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Takes PERC minus the sum of concepts 51, 59, 65 and REDO rather than minus
                    ' DEDU.
                    .Item("CHEQ1").Total = .Item("PERC").Total - _
                                          (.Item("51").Total + _
                                           .Item("59").Total + _
                                           .Item("65").Total + _
                                           .Item("REDO").Total)
                End With
            End If
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only cash payers get TOTA, set to PERC minus DEDU. Other pay types leave TOTA
            ' unchanged, so a value from an earlier routine survives.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - _
                                          .Item("DEDU").Total
                End With
            End If
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
