' Computes per-worker values for keyed concepts in one calculation period: day counts first, then
' amounts built from daily wages and rate tables, then totals over the whole collection. Each
' function reads the worker, the period, global parameters and tables, and the shared concept
' collection, and writes its result into Total (sometimes Cap1) of concepts in that same
' collection. No value is assigned to the function results, so callers read everything from the
' collection. Later functions read totals that earlier ones set (DVIG, DAUS, DINCAP, DNOM, DPEND),
' so the caller must run them in dependency order. Errors are shown in a message box and the run
' continues.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets DVIG.Total. When Capturado is set it takes Cap1 as is. Otherwise it is the worker's
    ''' DiasTrabajados minus the DVAC, DIASC and DPXP totals, e.g. 15 − (3 + 0 + 0) = 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vac As Double = 0
        Dim sdias_inc As Double = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("DVIG").Capturado Then
                oCONCEPTOS("DVIG").Total = oCONCEPTOS("DVIG").Cap1
            Else
                vac = oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total + oCONCEPTOS("DPXP").Total
                ' sdias_inc adds up five day concepts and is used only by the override below.
                sdias_inc = CDbl(oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total)

                oCONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados - (vac)
                ' When PagoVigencia is "NO", Categoria starts with "Q" and those five day totals
                ' exceed DiasTrabajados, DVIG gets the full DiasTrabajados and the subtraction is
                ' ignored: a sum of 16 against 15 worked days gives DVIG 15.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(oPERIODO.Categoria, 1, 1) = "Q" And sdias_inc > oTRABAJADOR.DiasTrabajados Then
                        '22/04/2015 : Se comentaron las incapacidades, y mostraban pago vigente para otros tipos de categorias
                        oCONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados
                    End If
                End If
                ' The clamp runs after the override. Subtracting more days than were worked, e.g.
                ' 2 − 5, leaves 0 rather than −3. The captured branch is not clamped.
                If oCONCEPTOS("DVIG").Total < 0 Then oCONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            ' On error the message includes the worker's key, and DVIG keeps whatever was assigned
            ' before the failure.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills SEPD from DNOM and DVIG, which must already be set, and then overwrites DAUS.
    ''' c_DAUS_DiasAusentismos also writes DAUS.Total, so the value later formulas read depends on
    ''' which of the two runs last.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim factor_faltas As Integer = 0
        Dim importe1 As Object
        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            If gPARAMS02.PagoVigencia = "NO" Then
                importe1 = oCONCEPTOS("DNOM").Total / 6
            Else
                importe1 = oCONCEPTOS("DVIG").Total / 6
            End If
            ' Cap1 and Total are always one sixth of DNOM and DVIG, whatever PagoVigencia says.
            ' DNOM 12 gives Cap1 2, and DVIG 9 gives Total 1.5.
            oCONCEPTOS("SEPD").Cap1 = oCONCEPTOS("DNOM").Total / 6
            oCONCEPTOS("SEPD").Total = oCONCEPTOS("DVIG").Total / 6
            ' A seven-day period zeroes both values.
            If oPERIODO.Dias = 7 Then
                oCONCEPTOS("SEPD").Cap1 = 0
                oCONCEPTOS("SEPD").Total = 0
            End If
            ' With PagoVigencia "NO", DAUS becomes the sum of eight day concepts, DINCAP among
            ' them. Any other setting fixes DAUS at 7, regardless of the period length.
            If gPARAMS02.PagoVigencia = "NO" Then
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + _
                                           oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + _
                                           oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + _
                                           oCONCEPTOS("DIASS").Total
            Else
                oCONCEPTOS("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS.Total from Cap1 when Cap1 is nonzero or Capturado is set, and otherwise from the
    ''' worker's DiasAusentismo. A Cap1 of 0 is used only when Capturado is set. The last three
    ''' parameters are not read.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("DAUS").Cap1 <> 0 Or oCONCEPTOS("DAUS").Capturado Then
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DAUS").Cap1
            Else
                oCONCEPTOS("DAUS").Total = oTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows from GetAusentismos whose fecha_ausentismo lies between FechaInicial and
    ''' FechaFinal, both ends included, and whose tipo_ausentismo is 'PE'. Each row counts as one
    ''' day, so two rows on the same date count as two. The count is stored in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim tblAusentismos As Data.DataTable
        Dim dr() As Data.DataRow
        Dim mFiltro As String
        Dim mDias As Integer
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            tblAusentismos = oTRABAJADOR.GetAusentismos
            If Not tblAusentismos Is Nothing Then
                ' The dates go between # signs in month/day/year order, which is the form
                ' DataTable filter expressions use for date literals.
                mFiltro = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaInicial, "MM/dd/yyyy") & "#)" & _
                          " AND (fecha_ausentismo<=#" & Format(oPERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & _
                          " AND (tipo_ausentismo IN ('PE'))"
                dr = tblAusentismos.Select(mFiltro)
                mDias = dr.Length
            End If
            ' If GetAusentismos returns Nothing, mDias keeps its default of 0, so DPE is reset to
            ' 0 rather than left unchanged.
            oCONCEPTOS("DPE").Total = mDias
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC with no adjustment.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            oCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function




    ''' <summary>
    ''' Uses the same rule as c_DAUS_DiasAusentismos, applied to DINCAP. Cap1 is used when it is
    ''' nonzero or Capturado is set; otherwise the value is the worker's DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("DINCAP").Cap1 <> 0 Or oCONCEPTOS("DINCAP").Capturado Then
                oCONCEPTOS("DINCAP").Total = oCONCEPTOS("DINCAP").Cap1
            Else
                oCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PIMSP is the sum of itotal1 to itotal7 plus ivsT416. Each term is a daily wage times a day
    ''' count times a percentage taken from the newest rate row. PROIV and PROCV receive two of
    ''' those terms on their own, so those amounts are also counted inside PIMSP. DAUS, DINCAP, DNOM
    ''' and DPEND must already be set.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim dr() As Data.DataRow
        Dim drw As Data.DataRow
        Dim sbc_uma As Double
        Dim uma_tres_veces As Double
        Dim uma_veinticinco_veces As Double
        Dim cfp1 As Double
        Dim cpp2 As Double
        Dim pdp3 As Double
        Dim crpp4 As Double
        Dim cpatrppagadinero As Double
        Dim ivp1 As Double
        Dim ivsinTopes1 As Double
        Dim guardersevr As Double
        Dim ivst1 As Double
        Dim porc_retiro As Double
        Dim porc_cesantia_vejez As Double
        Dim porc_aportacion_infonavit As Double

        Dim itotal1 As Double
        Dim itotal2 As Double
        Dim itotal3 As Double
        Dim itotal4 As Double
        Dim itotal5 As Double
        Dim itotal6 As Double
        Dim itotal7 As Double
        Dim sdias_faltas As Integer
        Dim sdias_ause As Integer
        Dim sriesgo As Double
        Dim provimss As Double
        Dim factor_faltas As Integer

        Try
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR

            ' The base is UMA_Diario when the PIMSP concept's AplicaUma is "SI", and
            ' SalarioMinimoDf otherwise. Its 3× and 25× multiples are the thresholds used below: a
            ' base of 100 gives 300 and 2500.
            sbc_uma = CDbl(IIf(oCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            uma_veinticinco_veces = sbc_uma * 25
            uma_tres_veces = sbc_uma * 3

            Dim ivsT416 As Double
            Dim ivsT3 As Double

            ' Obtener Dias del Mes
            Dim iDiasMes As Integer = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))

            factor_faltas = 0
            'Obtenemos archivo de Con porcentajes de Calculos
            dr = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If dr.Length > 0 Then
                drw = dr(0)
                cfp1 = drw("cfp")
                cpp2 = drw("cpp")
                pdp3 = drw("pdp")
                crpp4 = drw("crpp")
                ivp1 = drw("ivp")
                guardersevr = drw("guard")
                ivst1 = drw("ivst")
                ' For these three columns a DBNull value becomes a rate of 0.
                porc_retiro = IIf(Not IsDBNull(drw("retiro")), drw("retiro"), 0)
                porc_cesantia_vejez = IIf(Not IsDBNull(drw("cvp")), drw("cvp"), 0)
                porc_aportacion_infonavit = IIf(Not IsDBNull(drw("APINF")), drw("APINF"), 0)
            End If

            Dim sdias_ause_total As Integer
            Dim sdias_inc As Integer
            ' Asignar Numero de días de Ausentismo
            sdias_ause_total = oCONCEPTOS("DAUS").Total - oCONCEPTOS("DINCAP").Total
            sdias_inc = oCONCEPTOS("DINCAP").Total


            ' The rate for itotal5 comes from the first gdtREgPATRONALES row whose
            ' CLAVE_TRABAJADOR matches the worker's key. With no such row the rate is 0, and so is
            ' itotal5.
            dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dr.Length > 0 Then
                drw = dr(0)
                sriesgo = drw("RIESGO_TRABAJO")
            Else
                sriesgo = 0
            End If

            ' factor_faltas is 0, so it adds nothing. itotal1 to itotal4 deduct only the DINCAP
            ' days, while the later terms deduct all of DAUS. With Dias 15, DAUS 3 and DINCAP 1,
            ' the first terms use 14 days and the terms from itotal5 on use 12.
            itotal1 = (sbc_uma * (oPERIODO.Dias + factor_faltas - sdias_inc)) * (cfp1 / 100)
            ' itotal2 applies only to the part of SueldoIntegrado above three times the base. With
            ' base 100 and SueldoIntegrado 450, it is 150 × 14 days × cpp/100.
            If mTRABAJADOR.SueldoIntegrado > uma_tres_veces Then
                itotal2 = ((mTRABAJADOR.SueldoIntegrado - uma_tres_veces) * (oPERIODO.Dias + factor_faltas - sdias_inc)) * (cpp2 / 100)
            Else
                itotal2 = 0
            End If
            itotal3 = (mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + factor_faltas - sdias_inc)) * (pdp3 / 100)
            itotal4 = (mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + factor_faltas - sdias_inc)) * (crpp4 / 100)

            itotal5 = (mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + factor_faltas - (sdias_inc + sdias_ause_total))) * (sriesgo / 100)

            ' At or above 25 times the base, itotal6 uses base × ivst1 in place of
            ' SueldoIntegrado, which caps the wage used.
            If mTRABAJADOR.SueldoIntegrado >= uma_veinticinco_veces Then
                itotal6 = (sbc_uma * ivst1 * (oPERIODO.Dias - (sdias_inc + sdias_ause_total))) * (ivp1 / 100)
            Else
                itotal6 = (mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + factor_faltas - (sdias_inc + sdias_ause_total))) * (ivp1 / 100)
            End If
            itotal7 = (mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + factor_faltas - (sdias_inc + sdias_ause_total))) * (guardersevr / 100)

            ' ivsT416 uses the same cap and the same DAUS-reduced day count, with the cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= uma_veinticinco_veces Then
                ivsT416 = sbc_uma * ivst1 * (oPERIODO.Dias + factor_faltas - (sdias_inc + sdias_ause_total)) * (porc_cesantia_vejez / 100)
                ivsT3 = sbc_uma * ivst1 * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + factor_faltas) * (porc_aportacion_infonavit / 100)
            Else
                ivsT416 = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + factor_faltas - (sdias_inc + sdias_ause_total)) * (porc_cesantia_vejez / 100)
                ivsT3 = mTRABAJADOR.SueldoIntegrado * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + factor_faltas) * (porc_aportacion_infonavit / 100)
            End If

            oCONCEPTOS("PROIV").Total = itotal6
            oCONCEPTOS("PROCV").Total = ivsT416
            oCONCEPTOS("PIMSP").Total = itotal1 + itotal2 + _
                                        itotal3 + itotal4 + itotal5 + itotal6 + _
                                        itotal7 + ivsT416

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' PINFP is SueldoIntegrado × (Dias + dias_extra − DAUS) × 0.05, so DAUS must be set first. For
    ''' example, 500 × (15 + 1 − 2) × 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim sdias_ause As Integer
            Dim dias_extra As Integer
            Dim iDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            dias_extra = 0
            ' dias_extra adds one day only when all five conditions hold: FechaInicial's month has
            ' 31 days, Categoria starts with "Q", IsMesFin is true, TipoTrabajador starts with "C"
            ' and PagoConfianza is set. The VB And operator evaluates every operand, so
            ' TipoTrabajador is trimmed even when an earlier test fails.
            If iDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And
                Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                gPARAMS02.PagoConfianza Then
                dias_extra = 1
            End If

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            ' DAUS is stored in an Integer, so a fractional total is rounded before the
            ' subtraction.
            sdias_ause = oCONCEPTOS("DAUS").Total
            oCONCEPTOS("PINFP").Total = oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + dias_extra - sdias_ause) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROAG is dias_aguinaldo / 365 × (DNOM + DPEND) × SueldoDiario, using the matching row for
    ''' the worker's seniority and type.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim dr() As Data.DataRow
            Dim dr2 As Data.DataRow
            Dim iantig As Integer
            Dim fact_agui As Integer
            Dim total As Double
            oCONCEPTOS = mCONCEPTOS

            ' Completed years at the period end, plus one. Hiring in December with a period
            ' ending the next January gives 0, so iantig is 1. antiguedad is matched as text,
            ' and with no matching row the provision is 0.
            iantig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The row is matched on the trimmed TipoTrabajador and on iantig, and only the first
            ' match is used.
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim _
                & "' AND antiguedad = '" & iantig & "'")
            If dr.Length > 0 Then
                dr2 = dr(0)
                fact_agui = CInt(dr2("dias_aguinaldo"))
                ' With 15 days, DNOM 15, DPEND 0 and SueldoDiario 300, the result is 15 / 365 × 15
                ' × 300 ≈ 184.93. The / operator divides in floating point, so the integer day
                ' count is not truncated.
                total = fact_agui / 365 * _
                    (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total) * _
                    mTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS("PROAG").Total = total

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but writes AGUI and adds
    ''' dias_extra to the day count. dias_extra follows the same five-part condition as in
    ''' c_PINFP_PROVISION_INFONAVIT_. With no table row, total stays 0 and AGUI is reset to 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim dr() As Data.DataRow
            Dim iantig As Integer
            Dim fact_agui As Integer
            Dim total As Double
            Dim iDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim dias_extra As Integer = 0
            If iDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And
                Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                gPARAMS02.PagoConfianza Then
                dias_extra = 1
            End If
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO

            iantig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim _
                & "' AND antiguedad = '" & iantig & "'")

            If dr.Length > 0 Then
                Dim drw = dr(0)
                fact_agui = CInt(drw("dias_aguinaldo"))
                ' With dias_extra of 1, the earlier example becomes 15 / 365 × 16 × 300 ≈ 197.26.
                total = fact_agui / 365 * _
                    (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + dias_extra) * _
                    mTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS("AGUI").Total = total

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PVAC follows the AGUI pattern but uses dias_vacaciones from the same kind of row. For
    ''' example, 12 / 365 × (15 + 0 + 1) × 300 ≈ 157.81, and it is 0 when no row matches.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim dr() As Data.DataRow
            Dim iantig As Integer
            Dim fact_vac As Integer
            Dim porc_vac As Double
            Dim total As Double
            Dim iDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim dias_extra As Integer = 0
            If iDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And
                Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                gPARAMS02.PagoConfianza Then
                dias_extra = 1
            End If

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO

            iantig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim _
               & "' AND antiguedad = '" & iantig & "'")
            If dr.Length > 0 Then
                Dim drw = dr(0)
                fact_vac = CInt(drw("dias_vacaciones"))

                total = fact_vac / 365 * _
                        (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + dias_extra) * _
                        mTRABAJADOR.SueldoDiario

            End If
            oCONCEPTOS("PVAC").Total = total
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROPV scales the dias_vacaciones share by porcentaje_prima / 100. Unlike PVAC, it never adds
    ''' dias_extra: 12 / 365 × 15 × 300 × 25 / 100 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim dr() As Data.DataRow
            Dim dr2 As Data.DataRow
            Dim iantig As Integer
            Dim fact_vac As Integer
            Dim porc_prima_vac As Double
            Dim total As Double

            oCONCEPTOS = mCONCEPTOS
            iantig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim _
                & "' AND antiguedad = '" & iantig & "'")

            If dr.Length > 0 Then
                dr2 = dr(0)
                fact_vac = CInt(dr2("dias_vacaciones"))
                ' porcentaje_prima is treated as a percentage, so it is divided by 100 in the
                ' formula.
                porc_prima_vac = dr2("porcentaje_prima")
                total = fact_vac / 365 * _
                (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total) * _
                mTRABAJADOR.SueldoDiario * (porc_prima_vac / 100)
            End If
            oCONCEPTOS("PROPV").Total = total
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SAR is SueldoIntegrado × (Dias + dias_extra − DAUS) × 0.02. It uses the same day count as
    ''' PINFP with a different rate: 500 × 14 × 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim dr() As Data.DataRow
            Dim drw As Data.DataRow
            Dim sdias_ause As Integer
            Dim itotal1 As Double
            Dim dias_extra As Integer
            Dim iDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            dias_extra = 0
            If iDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And
                Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                gPARAMS02.PagoConfianza Then
                dias_extra = 1
            End If
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            ' Even after CDbl, assigning to the Integer sdias_ause rounds a fractional DAUS.
            sdias_ause = CDbl(oCONCEPTOS("DAUS").Total)
            itotal1 = oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + dias_extra - sdias_ause) * 0.02
            oCONCEPTOS("SAR").Total = itotal1

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker whose trimmed TipoTrabajador is "SAB",
    ''' ClaveCompania is "003" and ClaveSucursal is "043". In every other case AYDE is left as it
    ''' was.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim itotal1 As Double
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR


            If oTRABAJADOR.Activo Then
                If oTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If oTRABAJADOR.ClaveCompania.Trim = "003" And oTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        oCONCEPTOS("AYDE").Total = 210
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Totals the collection into PERC and NOGR, so it must run after every formula whose result
    ''' should be included.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO

            ' Both totals are zeroed first because the loop only adds. Without the reset, a rerun
            ' would add onto the previous result.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' PERC takes type "P" concepts that have Totaliza set, and NOGR takes type "P"
                ' concepts whose ClaseCon is "AJUSTE". The two tests are independent, so a concept
                ' meeting both is counted in each.
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += oCONCEPTO.Total
                End If
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += oCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
