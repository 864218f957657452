
' Computes payroll concepts for one worker and one period, reading and writing the Total of
' entries in the shared CLS_COLLECTION_CONCEPTOS keyed by concept code. The provision methods
' combine the worker's integrated or daily salary with the period's day count and with day counts
' taken from other concepts (DAUS, DINCAP, DVIG, DVAC, DPEND). They also use rate rows looked up
' in the dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION tables. The totalling methods sum
' concepts by type into PERC, NOGR, DEDU, EXEN and 2%SN, and the net-pay methods share PERC minus
' DEDU among CHEQ, TOTA and TARJ according to the payment type, so PERC and DEDU must be filled
' before them. Every method catches its own exceptions and shows them in a message box, and none
' of them returns a value.
Partial Public Class CLS_VELNENEX_CV : Implements I_FORMULARIO


#Region "METODOS"



    ''' <summary>
    ''' Builds the PIMSP provision as the sum of eight parts and also stores two of those parts in
    ''' PROIV and PROCV. The fixed-fee, excess, cash-benefit and medical parts count the period days
    ''' minus incapacity days. The risk, invalidez, guarderías and CreImss parts also subtract
    ''' absence days.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_PIMSP_PROVISION_IMSS_
        Try
            With mPERIODO
                With mCONCEPTOS


                    ' The base daily amount depends on the PIMSP concept's own AplicaUma flag:
                    ' "SI" selects the UMA daily value, and any other value selects
                    ' SalarioMinimoDf.
                    Dim SALARIOMINIMOGeneralPROV As Double = IIf(mCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Upper threshold of 25 times the base, used with >= at the invalidez and
                    ' CreImss branches; a base of 100 gives 2500.
                    Dim Salario_minimo_general_3 As Double = SALARIOMINIMOGeneralPROV * 25
                    ' Lower threshold of 3 times the base: only the integrated salary above it
                    ' pays the excess rate, so a base of 100 and SueldoIntegrado 450 charge the
                    ' rate on 150 per day.
                    Dim Salario_minimo_general_3_imss As Double = SALARIOMINIMOGeneralPROV * 3
                    Dim Prima_de_riesgo_trabajo As Double
                    Dim cuota_fija_porciento_PRESTACION As Double
                    Dim excedente_porciento_PRESTACION As Double
                    Dim pres_en_dinero_porciento_PRESTACION As Double
                    Dim gastos_medicos_porciento_PRESTACION As Double
                    Dim invalidez_vida_porciento_PATRONES As Double
                    Dim guarderias_porciento_PATRONES As Double
                    Dim invalidez_vida_exceso_porciento_PATRONES As Double
                    Dim dbo_imss_exceso_porc_PRESTACION As Double
                    Dim Cesatia_vejez_exposicion As Double
                    Dim cve_trabajador As Double

                    Dim SueldoDiarioIMSS As Double
                    Dim SueldoDiarioDias As Double
                    Dim ExcedenteIMSS As Double
                    Dim PdingrIMSS As Double
                    Dim PgmeIMSS As Double
                    Dim CestIMSS As Double
                    Dim RiesgoIMSS As Double
                    Dim InvalidezIMSS As Double
                    Dim GuarderiasIMSS As Double
                    Dim SecondarioIMSS As Double

                    'Buscamos el Porcentaje de Cada Concepto del IMSS en la tabla de IMSS
                    Dim Rows() As DataRow
                    Dim Row As DataRow
                    ' This takes the newest rate row dated on or before the period's start. If
                    ' there is no row, every rate stays 0 and only the risk premium part can be
                    ' non-zero.
                    Rows = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If Rows.Length > 0 Then
                        Row = Rows(0)
                        cuota_fija_porciento_PRESTACION = Row("cfp")
                        excedente_porciento_PRESTACION = Row("cpp")
                        pres_en_dinero_porciento_PRESTACION = Row("pdp")
                        gastos_medicos_porciento_PRESTACION = Row("crpp")
                        invalidez_vida_porciento_PATRONES = Row("ivp")
                        guarderias_porciento_PATRONES = Row("guard")
                        invalidez_vida_exceso_porciento_PATRONES = Row("ivst")
                        ' The retiro, cvp and APINF columns may be null in the table and then
                        ' count as 0.
                        Cesatia_vejez_exposicion = IIf(IsDBNull(Row("retiro")) = False, Row("retiro"), 0)
                        dbo_imss_exceso_porc_PRESTACION = IIf(IsDBNull(Row("cvp")) = False, Row("cvp"), 0)
                        SecondarioIMSS = IIf(IsDBNull(Row("APINF")) = False, Row("APINF"), 0)


                    End If

                    Dim CreImss As Double
                    Dim SecImss As Double

                    ' These day counts come from concepts computed earlier, so the DAUS and DINCAP
                    ' totals must be set before this method runs.
                    Dim Faltas As Integer = .Item("DAUS").Total
                    Dim INCAPACIDADES As Integer = .Item("DINCAP").Total
                    'buscamos el factor de riesgo en la tabla de registros patronales 
                    Rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If Rows.Length > 0 Then
                        Row = Rows(0)
                        Prima_de_riesgo_trabajo = Row("RIESGO_TRABAJO")
                    Else
                        Prima_de_riesgo_trabajo = 0
                    End If

                    'AQUI EMPIEZAN LOS CALCULOS

                    SueldoDiarioIMSS = SALARIOMINIMOGeneralPROV * (mPERIODO.Dias - INCAPACIDADES) * (cuota_fija_porciento_PRESTACION / 100)

                    ' Example: SueldoIntegrado 450, threshold 300, 15 days, 2 incapacity days and
                    ' a rate of 1.1 give 150 × 13 × 0.011 = 21.45.
                    If mTRABAJADOR.SueldoIntegrado > Salario_minimo_general_3_imss Then
                        ExcedenteIMSS = (mTRABAJADOR.SueldoIntegrado - Salario_minimo_general_3_imss) * (mPERIODO.Dias - INCAPACIDADES) * (excedente_porciento_PRESTACION / 100)
                    Else
                        ExcedenteIMSS = 0
                    End If
                    ' Both parts apply their rates to the whole integrated salary with no
                    ' threshold, over the days net of incapacity only.
                    PdingrIMSS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - INCAPACIDADES) * (pres_en_dinero_porciento_PRESTACION / 100)
                    PgmeIMSS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - INCAPACIDADES) * (gastos_medicos_porciento_PRESTACION / 100)
                    ' Example: SueldoIntegrado 500, 15 days, 2 incapacity days, 1 absence and a
                    ' premium of 0.5 give 500 × 12 × 0.005 = 30.
                    RiesgoIMSS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (INCAPACIDADES + Faltas)) * (Prima_de_riesgo_trabajo / 100)
                    ' At or above 25 times the base, the salary term is replaced by the base
                    ' multiplied by the ivst column. Below it, the worker's integrated salary is
                    ' used directly.
                    If mTRABAJADOR.SueldoIntegrado >= Salario_minimo_general_3 Then
                        InvalidezIMSS = SALARIOMINIMOGeneralPROV * invalidez_vida_exceso_porciento_PATRONES * ((mPERIODO.Dias - (INCAPACIDADES + Faltas))) * (invalidez_vida_porciento_PATRONES / 100)
                    Else
                        InvalidezIMSS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (INCAPACIDADES + Faltas)) * (invalidez_vida_porciento_PATRONES / 100)
                    End If
                    ' Guarderías has no threshold and uses the days net of both incapacity and
                    ' absences.
                    GuarderiasIMSS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (INCAPACIDADES + Faltas)) * (guarderias_porciento_PATRONES / 100)
                    ' The same 25-times test picks the base for CreImss and SecImss. SecImss
                    ' counts the DVIG, DVAC and DPEND days instead of the period days.
                    If mTRABAJADOR.SueldoIntegrado >= Salario_minimo_general_3 Then
                        CreImss = SALARIOMINIMOGeneralPROV * invalidez_vida_exceso_porciento_PATRONES * (mPERIODO.Dias - (INCAPACIDADES + Faltas)) * (dbo_imss_exceso_porc_PRESTACION / 100)
                        SecImss = SALARIOMINIMOGeneralPROV * invalidez_vida_exceso_porciento_PATRONES * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (SecondarioIMSS / 100)
                    Else
                        CreImss = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (INCAPACIDADES + Faltas)) * (dbo_imss_exceso_porc_PRESTACION / 100)
                        SecImss = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (SecondarioIMSS / 100)
                    End If
                    ' These writes come after every calculation, so an exception anywhere above
                    ' leaves PROIV, PROCV and PIMSP unchanged.
                    .Item("PROIV").Total = InvalidezIMSS
                    .Item("PROCV").Total = CreImss
                    ' PIMSP includes InvalidezIMSS and CreImss, the same values just written to
                    ' PROIV and PROCV.
                    .Item("PIMSP").Total = SueldoDiarioIMSS + ExcedenteIMSS + PdingrIMSS + PgmeIMSS + RiesgoIMSS + InvalidezIMSS + GuarderiasIMSS + CreImss

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PINFP is 5% of the integrated salary over the period days minus DAUS absences, without
    ''' subtracting incapacity days. Example: 400 × (15 − 1) × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_PINFP_PROVISION_INFONAVIT_
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim Faltas As Integer = .Item("DAUS").Total

                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (Faltas)) * (5 / 100)


                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority is completed years plus one, so a worker in the first year looks up the row for
    ''' antiguedad 1. Example: 15 aguinaldo days, DVIG + DVAC + DPEND = 15 and SueldoDiario 300 give
    ''' 15 / 365 × 15 × 300 = 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_PROAG_PROVISION_AGUINALDO_
        Try
            With mCONCEPTOS

                'Obtener la antigüedad del trabajador
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim TotalDias As Integer
                Dim SdoIntegradoCapturado As Boolean
                Dim porcentaje_prima As Double
                Dim Provision As Double

                Dim Rows() As DataRow
                Dim Row As DataRow

                ' The row is matched on the trimmed worker type and on seniority, with the
                ' seniority compared as quoted text.
                Rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

                If Rows.Length > 0 Then
                    Row = Rows(0)
                    TotalDias = Row("dias_aguinaldo")
                    ' VB's / operator divides in floating point, so the Integer TotalDias keeps
                    ' its yearly fraction rather than truncating to 0.
                    Provision = ((TotalDias / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario

                End If
                ' This line runs whether or not a row was found, so a missing table row sets PROAG
                ' to 0.
                .Item("PROAG").Total = Provision
            End With

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_ but writes the result into
    ''' AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_AGUI_PROVISION_AGUINALDO_
        Try
            With mCONCEPTOS

                'Obtener la antigüedad del trabajador
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim TotalDias As Integer
                Dim SdoIntegradoCapturado As Boolean
                Dim porcentaje_prima As Double
                Dim Provision As Double

                Dim Rows() As DataRow
                Dim Row As DataRow

                Rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

                If Rows.Length > 0 Then
                    Row = Rows(0)
                    TotalDias = Row("dias_aguinaldo")
                    Provision = ((TotalDias / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario

                End If
                .Item("AGUI").Total = Provision
            End With

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same seniority lookup, using dias_vacaciones. Example: 12 vacation days, 15 period days and
    ''' SueldoDiario 300 give 12 / 365 × 15 × 300 = 147.95. With no matching row, PVAC is set to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_PVAC_PROVISION_VACACIONES_
        Try
            With mCONCEPTOS

                'Obtener la antigüedad del trabajador
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim TotalDias As Integer
                Dim SdoIntegradoCapturado As Boolean
                Dim porcentaje_prima As Double
                Dim Provision As Double

                Dim Rows() As DataRow
                Dim Row As DataRow

                Rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

                If Rows.Length > 0 Then
                    Row = Rows(0)
                    TotalDias = Row("dias_vacaciones")
                    Provision = ((TotalDias / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario

                End If
                .Item("PVAC").Total = Provision
            End With

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The vacation provision is scaled by porcentaje_prima as a percent. Example: 147.95 with a 25
    ''' percent premium gives 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_PROPV_PROVISION_PRIMA_VACACIONES_
        Try
            With mCONCEPTOS

                'Obtener la antigüedad del trabajador
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim TotalDias As Integer
                Dim SdoIntegradoCapturado As Boolean
                Dim porcentaje_prima As Double
                Dim Provision As Double

                Dim Rows() As DataRow
                Dim Row As DataRow

                Rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

                If Rows.Length > 0 Then
                    Row = Rows(0)
                    TotalDias = Row("dias_vacaciones")
                    porcentaje_prima = Row("porcentaje_prima")
                    Provision = ((TotalDias / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)

                End If
                .Item("PROPV").Total = Provision
            End With

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR is 2% of the integrated salary over the period days minus DAUS absences. Example: 400 ×
    ''' 14 × 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_SAR_PROVISION_SAR_
        Try
            With mCONCEPTOS

                Dim faltaSAR As Integer = .Item("DAUS").Total

                Dim importeSAR As Double
                importeSAR = ((mTRABAJADOR.SueldoIntegrado) * (mPERIODO.Dias - (faltaSAR))) * (2 / 100)
                .Item("SAR").Total = importeSAR


            End With

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PERC and NOGR are reset first so that running the formulas again does not add onto totals
    ''' from an earlier run. NOGR takes every "P" concept of class AJUSTE even when Totaliza is
    ''' false.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_PERC_PERCEPCIONES_
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                End If
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DEDU is reset and then collects only "D" concepts whose Totaliza flag is true.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DEDU_DEDUCCIONES_
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured CHEQ takes the first non-zero of Cap1, Cap2 and Cap3, and becomes 0 when all
    ''' three are zero. The method does not touch CHEQ for payment types other than TARJETA and
    ''' CHEQUE.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_CHEQ_NOMINA_ELECTRONICA_
        Dim dt As New DataTable
        Try
            With mCONCEPTOS

                If .Item("CHEQ").Capturado Then

                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If

                Else

                    ' The payment type is trimmed and upper-cased before comparing, so "tarjeta "
                    ' also matches.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                        ' In a PTU period, the worker's key is looked up in dbENC77 among rows
                        ' whose cve343 is 'NO', with the key passed as a parameter.
                        If mPERIODO.IsPtu = True Then

                            Dim Consult_2 As String
                            Consult_2 = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE" &
                               "(T.cve107 = @Clave) and (T.cve343 = 'NO')"
                            ' Each call opens its own connection with a 180-second timeout, and
                            ' the Finally block closes and disposes it even when Fill throws.
                            Dim CnSist_2 As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                            Dim Cmd_2 As New SqlClient.SqlCommand
                            Cmd_2.Connection = CnSist_2
                            Cmd_2.CommandTimeout = 180
                            Cmd_2.CommandType = CommandType.Text

                            Dim Da_2 As SqlClient.SqlDataAdapter
                            Cmd_2.CommandText = Consult_2
                            Cmd_2.Parameters.AddWithValue("@Clave", mTRABAJADOR.Clave.Trim)
                            Da_2 = New SqlClient.SqlDataAdapter(Cmd_2)
                            Try
                                CnSist_2.Open()
                                Da_2.Fill(dt)
                            Finally
                                CnSist_2.Close()
                                Cmd_2.Dispose()
                                Da_2.Dispose()
                                CnSist_2.Dispose()
                            End Try

                            ' Exactly one matching row sends the net to TOTA and leaves CHEQ as it
                            ' was. Zero or several rows send it to CHEQ.
                            If dt.Rows.Count = 1 Then
                                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                            Else
                                .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                            End If

                            dt.Dispose()

                        Else
                            ' Outside a PTU period, CHEQ is simply PERC minus DEDU, so both totals
                            ' must already be computed.
                            .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                        End If

                    End If 'tipo pago tarjeta- cheque
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' CHEQ1 subtracts concepts 51, 59, 65 and REDO from PERC instead of DEDU. Example: PERC 10000,
    ''' 51 = 1200, 59 = 300 and the others 0 give 8500.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_CHEQ1_MONEDA_EXTRANJERA_
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured TOTA follows the same Cap1, Cap2, Cap3 order as CHEQ. Otherwise only an EFECTIVO
    ''' worker gets PERC minus DEDU, and other payment types leave TOTA as it was.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_TOTA_NOMINA_EN_EFECTIVO_
        Try
            With mCONCEPTOS
                If .Item("TOTA").Capturado Then
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        With mCONCEPTOS
                            .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                        End With
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Clears CHEQ, TOTA and TARJ, then puts the whole net in the one that matches the payment
    ''' type, without checking captured values. Example: PERC 8000, DEDU 1500 and TARJETA give TARJ
    ''' 6500 with the other two at 0. An unknown payment type leaves all three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_CHEQ_NOMINA_ELECTRONICA2_
        Try
            With mCONCEPTOS

                Dim Neto As Double
                Neto = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' EXEN adds the Exento amount of every "P" concept with a non-zero Total, whether or not the
    ''' concept totalizes.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_EXEN_EXENTOS_NOMINA_
        Dim mCONCEPTO As CLS_CONCEPTO

        Dim total_exento As Double
        Try
            total_exento = 0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Then
                    total_exento += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = total_exento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by FactorSubcidio taken as a percent, so it must run after the EXEN total is
    ''' computed. Example: EXEN 1000 with factor 53 gives EXDED 530 and EXNDE 470. With a factor of
    ''' 0, both keep their previous values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_EXEN_DEDUCIBLE_
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim porcentaje As Double = gPARAMS02.FactorSubcidio / 100
                    Dim ExenDedu As Double = .Item("EXEN").Total * porcentaje
                    Dim ExenNoDedu As Double = .Item("EXEN").Total - ExenDedu
                    .Item("EXDED").Total = ExenDedu
                    .Item("EXNDE").Total = ExenNoDedu
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Exceptions thrown by GENERA_PERCEPCION_GRAVADA_ are reported here under this method's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_PGR1_PERCEPCION_GRAVADA_
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DOS_POR_CIENTO_SN_
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim Clave As String

        Try
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                Clave = "," & mCONCEPTO.Clave.Trim & ","
                ' Both the concept key and the configured list are wrapped in commas, with spaces
                ' removed from the list. A list "1, 10" becomes ",1,10,", so key 1 matches ",1,"
                ' but key 11 does not match. Only non-zero, totalizing "P" concepts count.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", Clave) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' The parameter is used as a plain multiplier, not divided by 100. A factor of
                    ' 0.02 on a Total of 5000 adds 100.
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
