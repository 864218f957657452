' Computes one worker's payroll concepts for one period: day counts (vacation, worked, seventh
' day, absence, special permission, rest, incapacity) and employer provisions (social security,
' PINFP, year-end bonus, vacations, vacation premium). Each method reads and writes Total or Cap1
' on the shared concepts collection, keyed by concept code, so a later method sees what an earlier
' one stored: DVIG reads DVAC, SEPD reads DNOM and DVIG, and PIMSP reads DAUS and DINCAP. For
' several day counts, a captured value (Capturado or a nonzero Cap1) replaces the computed one.
' Rates and lookups come from gPARAMS02 and the tables dbPORCIMSS, gdtREgPATRONALES and
' dbTIPOSINTEGRACION. Each method catches its own errors and shows them in a message box, and any
' totals already written stay in place.
Partial Public Class CLS_CRYSTAL_NAR
    Implements I_FORMULARIO

    ' PREVISIONES ---------------------------------------------------------------------------------------------------------

    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Paid days are nominal plus pending days; CInt rounds the sum to a whole
                        ' number.
                        Dim mDias As Integer = CInt(.Item("DNOM").Total + .Item("DPEND").Total)
                        Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim mSBC As Double = mSalarioMinimo * mDias
                        mSBC = Decimal.Truncate(mSBC)
                        Dim s As String

                        ' Every concept in the collection is tested, and the totals of those
                        ' listed in ConceptosPrevisionSocial with type "P" are summed into concept
                        ' 49.
                        For Each mp As CLS_CONCEPTO In mCONCEPTOS
                            s = mp.Clave.Trim & ","
                            ' The list is wrapped in commas, spaces removed, and searched for
                            ' ",key,", so only a whole entry matches: "4" is not found in "49,"
                            ' and "9" is not found in "49,". InStr returns 0 when the key is absent.
                            If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & s) > 0 And mp.TipoConcepto.Trim = "P" Then
                                ' Nothing here resets concept 49 first, so the sum is added to
                                ' whatever Total it already holds.
                                .Item("49").Total += mp.Total
                            End If
                        Next
                        ' EX49 copies the whole accumulated 49 total.
                        .Item("EX49").Total = .Item("49").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' On error the message is shown, and any amounts already added to 49 stay there.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDiasVacaciones As Integer = 0
            Dim mTemp As Integer
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A captured DVAC overrides the worker's figure only when Cap1 is nonzero;
                        ' captured with Cap1 = 0 leaves DVAC.Total as it was.
                        If .Item("DVAC").Capturado = True Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            End If
                        Else
                            ' Only a positive vacation count from the worker is written; zero or a
                            ' negative value keeps the previous Total.
                            mTemp = mTRABAJADOR.DiasVacaciones
                            If mTemp > 0 Then
                                .Item("DVAC").Total = mTemp
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDiasTrabajados As Double = 0
            Dim mSabados As Double = 0
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A captured DVIG takes Cap1 as it stands, even when it is zero.
                        If .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            ' Vacation, DIASC and DPXP days are taken out of the worker's worked
                            ' days; for example 15 worked, DVAC 3, DIASC 0, DPXP 1 gives DVIG 11.
                            mDiasTrabajados = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                            ' The five-concept sum is used only for the fortnightly override
                            ' below.
                            mSabados = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mDiasTrabajados
                            If (gPARAMS02.PagoVigencia = "NO") Then
                                ' When PagoVigencia is "NO", the category starts with "Q" and
                                ' those five concepts total 15 or more, DVIG is set to 15,
                                ' replacing the subtraction.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mSabados >= 15 Then
                                    .Item("DVIG").Total = 15
                                End If
                            End If
                            ' The zero floor is applied after the override; for example 10 worked
                            ' days less 12 deducted days gives -2, stored as 0.
                            If .Item("DVIG").Total < 0 Then
                                .Item("DVIG").Total = 0
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDias As Integer = 0
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mSep
                        If gPARAMS02.PagoVigencia = "NO" Then
                            mSep = .Item("DNOM").Total / 6
                        Else
                            mSep = .Item("DVIG").Total / 6
                        End If
                        ' Cap1 always gets DNOM/6 and Total gets DVIG/6, whatever PagoVigencia
                        ' holds; for example DVIG 12 gives a Total of 2.
                        .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                        .Item("SEPD").Total = .Item("DVIG").Total / 6

                        ' Seven-day periods zero both values.
                        If mPERIODO.Dias = 7 Then
                            .Item("SEPD").Cap1 = 0
                            .Item("SEPD").Total = 0
                        End If
                        ' With PagoVigencia "NO", DAUS is the sum of eight day concepts; otherwise
                        ' it is set to 7. c_DAUS_DiasAusentismos also writes DAUS.Total, so the
                        ' value kept depends on which of the two runs last.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        Else
                            .Item("DAUS").Total = 7
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A nonzero Cap1 or the captured flag makes Cap1 the total; otherwise the
                    ' worker's absence days are used.
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Each absence row of type 'PE' dated inside the period counts as one day.
                        Dim mTABLA As DataTable = mTRABAJADOR.GetAusentismos
                        Dim mTotalPE As Integer
                        ' With no table, mTotalPE keeps its Integer default of 0, so DPE is set to
                        ' 0.
                        If Not mTABLA Is Nothing Then
                            ' Both ends of the period are included, because the filter uses >= and
                            ' <= on the date literals.
                            Dim mSEL As String = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & _
                              "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & _
                              "#) AND (tipo_ausentismo IN ('PE'))"
                            Dim mROWS As DataRow() = mTABLA.Select(mSEL)
                            mTotalPE = mROWS.Length
                        End If
                        mCONCEPTOS.Item("DPE").Total = mTotalPE
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' The rest days are copied straight from the worker, with no captured override,
                ' unlike DAUS and DINCAP.
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same rule as DAUS: a nonzero Cap1 or the captured flag wins; otherwise the
                ' worker's incapacity days are used.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mTRABAJADOR
                        ' Every cap and threshold below is a multiple of this daily minimum wage;
                        ' with SM 100 the 25× cap is 2500 and the 3× threshold is 300.
                        Dim mSM As Double = gPARAMS02.SalarioMinimoDf
                        Dim mTOPESM As Double = mSM * 25
                        Dim mTOPE3SM As Double = mSM * 3
                        Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' The factor stays 0 in this method, so it adds nothing to any day count
                        ' here, unlike the provision methods below where it can become 1.
                        Dim mFactorFinQuincenal As Integer = 0
                        Dim mCFP As Double
                        Dim mCPP As Double
                        Dim mPDP As Double
                        Dim mCRPP As Double
                        Dim mIVP As Double
                        Dim mIVST As Double
                        Dim mRETIRO As Double
                        Dim mCVP As Double
                        Dim mAPINF As Double
                        Dim mGuardeViejez As Double
                        Dim mRIESGO_TRABAJO As Double
                        Dim mTemp As Double
                        Dim mPOR_PRIMA_RIESGO As Double
                        Dim mCuotaFija As Double
                        Dim mCuotaExcedente As Double
                        Dim mPrestacionesDinero As Double
                        Dim mCuotaRiesgo As Double
                        Dim mCuotaIVC As Double
                        Dim mProvisionIV As Double
                        Dim mGuarderias As Double
                        Dim mProvisionCV As Double

                        ' The rate row is the newest one dated on or before the period's start
                        ' date, written culture-free.
                        Dim mSEL As String = "FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"
                        Dim mROW As DataRow
                        Dim mROWS As DataRow() = dbPORCIMSS.Select(mSEL, "FECHA DESC")
                        ' If no rate row is dated on or before the start, every rate from this
                        ' table stays 0, so every term except the one using the worker's risk
                        ' premium comes out 0.
                        If mROWS.Length > 0 Then
                            mROW = mROWS(0)
                            mCFP = mROW("cfp")  'Cuota fija del patrón
                            mCPP = mROW("cpp")  'Cuota por exc del patrón
                            mPDP = mROW("pdp")  'Prestaciones en dinero patrón
                            mCRPP = mROW("crpp") 'Cuota riesgo de trabajo pat
                            mIVP = mROW("ivp") 'Invalidez y vida del patró
                            mGuardeViejez = mROW("guard") 'Guarderias
                            mIVST = mROW("ivst")
                            ' Only retiro, cvp and APINF fall back to 0 on DBNull; the other
                            ' columns are assigned directly.
                            mRETIRO = IIf(IsDBNull(mROW("retiro")) = False, mROW("retiro"), 0)
                            mCVP = IIf(IsDBNull(mROW("cvp")) = False, mROW("cvp"), 0)
                            mAPINF = IIf(IsDBNull(mROW("APINF")) = False, mROW("APINF"), 0)
                        End If
                        ' DAUS minus DINCAP gives the absence days that are not incapacity; for
                        ' example DAUS 3 and DINCAP 1 give 2. DAUS and DINCAP must already hold
                        ' this period's values.
                        Dim mDiasIncapacidad As Integer = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DINCAP").Total
                        Dim mIncapacidad As Integer = mCONCEPTOS.Item("DINCAP").Total

                        'Obtener riesgo de trabajo
                        mSEL = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
                        ' The risk percentage comes from the first employer-registration row for
                        ' this worker's key, or 0 when there is none.
                        mROWS = gdtREgPATRONALES.Select(mSEL)
                        If mROWS.Length > 0 Then
                            mROW = mROWS(0)
                            mPOR_PRIMA_RIESGO = mROW("RIESGO_TRABAJO")
                        Else
                            mPOR_PRIMA_RIESGO = 0
                        End If

                        'CALCULAR PROVISIONES
                        'CUOTA FIJA PATRON
                        mCuotaFija = mSM * (mPERIODO.Dias + mFactorFinQuincenal - mIncapacidad) * (mCFP / 100)

                        'CUOTA EXC PATRON
                        If mTRABAJADOR.SueldoIntegrado > mTOPE3SM Then
                            mCuotaExcedente = (mTRABAJADOR.SueldoIntegrado - mTOPE3SM) * (mPERIODO.Dias + mFactorFinQuincenal - mIncapacidad) * (mCPP / 100)
                        Else
                            mCuotaExcedente = 0
                        End If

                        'PREST EN DINERO PATRON
                        mPrestacionesDinero = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactorFinQuincenal - mIncapacidad) * (mPDP / 100)

                        'CUOTA RIESGO TRABAJO
                        mCuotaRiesgo = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactorFinQuincenal - mIncapacidad) * (mCRPP / 100)

                        'CUOTA IVC PATRON (PROV)
                        mCuotaIVC = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactorFinQuincenal - (mIncapacidad + mDiasIncapacidad)) * (mPOR_PRIMA_RIESGO / 100)

                        'IVC
                        If mTRABAJADOR.SueldoIntegrado >= mTOPESM Then
                            mProvisionIV = mSM * mIVST * (mPERIODO.Dias - (mIncapacidad + mDiasIncapacidad)) * (mIVP / 100)
                        Else
                            mProvisionIV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactorFinQuincenal - (mIncapacidad + mDiasIncapacidad)) * (mIVP / 100)
                        End If

                        'GUARDERIAS
                        mGuarderias = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactorFinQuincenal - (mIncapacidad + mDiasIncapacidad)) * (mGuardeViejez / 100)

                        ' The same 25-minimum-wage switch applies to the CV provision.
                        If mTRABAJADOR.SueldoIntegrado >= mTOPESM Then
                            mProvisionCV = mSM * mIVST * (mPERIODO.Dias + mFactorFinQuincenal - (mIncapacidad + mDiasIncapacidad)) * (mCVP / 100)
                            mTemp = mSM * mIVST * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mFactorFinQuincenal) * (mAPINF / 100)
                        Else
                            mProvisionCV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactorFinQuincenal - (mIncapacidad + mDiasIncapacidad)) * (mCVP / 100)
                            mTemp = mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mFactorFinQuincenal) * (mAPINF / 100)
                        End If

                        ' PROIV and PROCV are stored on their own and are also two of the eight
                        ' terms summed into PIMSP.
                        mCONCEPTOS.Item("PROIV").Total = mProvisionIV
                        mCONCEPTOS.Item("PROCV").Total = mProvisionCV
                        mCONCEPTOS.Item("PIMSP").Total = mCuotaFija + mCuotaExcedente + mPrestacionesDinero + mCuotaRiesgo + mCuotaIVC + mProvisionIV + mGuarderias + mProvisionCV

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim mFactorFinQuincenal As Integer = 0

                        ' One extra day is added only when the month has 31 days, the category
                        ' starts with "Q", the period is flagged as month end, the worker type
                        ' starts with "C" and PagoConfianza is on.
                        If mDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            mFactorFinQuincenal = 1
                        End If
                        ' Every DAUS day, including incapacity, is taken out of the base days
                        ' here.
                        Dim mIncapacidad As Integer = mCONCEPTOS.Item("DAUS").Total
                        ' 5% of the integrated salary for each net day: SI 200, 15 days, factor 1
                        ' and DAUS 2 give 200 × 14 × 0.05 = 140.
                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + mFactorFinQuincenal - mIncapacidad) * 0.05
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Completed years of service plus one, so the first year of service looks up
                ' row 1. A hire in December with a period ending the next January gives 0 + 1 = 1.
                Dim mAños As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDiasAguinaldo As Integer
                Dim mAguinaldo As Double
                ' The row is matched on worker type and on years of service compared as a quoted
                ' string value.
                Dim mROWS As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAños & "'")
                ' With no matching row, mAguinaldo stays 0, so PROAG is set to 0.
                If mROWS.Length > 0 Then
                    mDiasAguinaldo = mROWS(0)("dias_aguinaldo")
                    ' Bonus days are prorated over 365 and applied to paid days: 15 bonus days, 15
                    ' paid days and a daily wage of 365 give 15/365 × 15 × 365 = 225.
                    mAguinaldo = (mDiasAguinaldo / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = mAguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mDiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim mFactorFinQuincenal As Integer = 0

                        ' Same month-end extra-day rule as PINFP.
                        If mDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            mFactorFinQuincenal = 1
                        End If
                        Dim mAños As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim mDiasAguinaldo As Integer
                        Dim mAguinaldo As Double
                        Dim mROWS As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAños & "'")
                        If mROWS.Length > 0 Then
                            mDiasAguinaldo = mROWS(0)("dias_aguinaldo")
                            ' This formula matches PROAG except for the extra month-end day, and
                            ' its result goes to AGUI instead of PROAG.
                            mAguinaldo = (mDiasAguinaldo / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mFactorFinQuincenal) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("AGUI").Total = mAguinaldo
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mDiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim mFactorFinQuincenal As Integer = 0

                        ' Same month-end extra-day rule as PINFP.
                        If mDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            mFactorFinQuincenal = 1
                        End If
                        Dim mAños As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim mDiasVacaciones As Integer
                        Dim mVacaciones As Double
                        Dim mROWS As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAños & "'")
                        If mROWS.Length > 0 Then
                            ' Vacation days for the seniority row replace bonus days; for example
                            ' 12 days, 16 paid days and a daily wage of 100 give 12/365 × 16 × 100
                            ' ≈ 52.60.
                            mDiasVacaciones = mROWS(0)("dias_vacaciones")
                            mVacaciones = (mDiasVacaciones / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mFactorFinQuincenal) * mTRABAJADOR.SueldoDiario
                        End If
                        ' With no matching row, mVacaciones stays 0, so PVAC is set to 0.
                        mCONCEPTOS.Item("PVAC").Total = mVacaciones

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This method adds no month-end extra day, unlike PVAC.
                Dim mAños As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDiasVacaciones As Integer
                Dim mPrimaVacaciones As Double
                Dim mPorcentajePrima As Double
                Dim mROWS As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAños & "'")
                If mROWS.Length > 0 Then
                    mDiasVacaciones = mROWS(0)("dias_vacaciones")
                    ' The premium percentage comes from the same row as the vacation days.
                    mPorcentajePrima = mROWS(0)("porcentaje_prima")
                    ' For example 12 vacation days, 15 paid days, a daily wage of 365 and 25% give
                    ' 12/365 × 15 × 365 × 0.25 = 45.
                    mPrimaVacaciones = (mDiasVacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorcentajePrima / 100)
                End If
                ' With no matching row, PROPV is set to 0.
                .Item("PROPV").Total = mPrimaVacaciones
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

End Class
