' Payroll formula routines that each compute one concept's Total in the shared concept collection
' for a single worker and period, reading other concepts by code and writing results back into the
' same collection. Because the routines feed each other through that collection, call order
' matters. Day counts come first, and DAUS and DINCAP must follow DVIG because they subtract
' captured days from it. The provisions then read DVIG, DVAC, DPEND, DAUS and DINCAP, PERC and
' DEDU are summed next, CHEQ, CHEQ1 and TOTA read those sums, and EXDED/EXNDE read EXEN. None of
' the functions sets a return value, and each one catches its own exceptions and shows a message
' box, so a failure leaves the totals it had already written and does not stop the caller.
Imports System.Windows.Forms

Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO


#Region "c_DVIG_DiasTrabajados"
    ''' <summary>
    ''' Computes days in force (DVIG). A nonzero Cap1 or the Capturado flag makes the captured value
    ''' win. Otherwise, if concept "50" was captured, DVIG is fixed at 15. Otherwise it is
    ''' DiasTrabajados minus the DVAC and DPXP totals, so those two must be computed beforehand.
    ''' Every PagoConfianza, worker-type and month-end branch below ends in that same subtraction.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim mID As Integer = 0
        Dim dPERiodo As CLS_PERIODO
        Dim dTRAbajador As CLS_TRABAJADORc

        Try

            dTRAbajador = mTRABAJADOR
            dPERiodo = mPERIODO
            cols = mCONCEPTOS

            If cols.Item("DVIG").Cap1 <> 0 Or cols.Item("DVIG").Capturado = True Then
                cols.Item("DVIG").Total = cols.Item("DVIG").Cap1
            Else

                ' The GoTo skips the day subtraction but still passes through the clamp at
                ' CALCULAR_VALOR.
                If cols.Item("50").Capturado = True Then
                    cols.Item("DVIG").Total = 15
                    GoTo CALCULAR_VALOR
                End If

                If gPARAMS02.PagoConfianza = True Then

                    If (dTRAbajador.TipoTrabajador.Trim = "CA" Or dTRAbajador.TipoTrabajador.Trim = "CAA") And dPERiodo.IsMesFin = True Then
                        If dPERiodo.Dias >= 15 And dTRAbajador.DiasTrabajados > 15 Then
                            ' Example: 15 worked days, 3 vacation days and 0 DPXP give 12. With 2
                            ' worked days and 3 vacation days the result is -1, which the clamp
                            ' below turns into 0.
                            cols.Item("DVIG").Total = dTRAbajador.DiasTrabajados - cols.Item("DVAC").Total - cols.Item("DPXP").Total
                        Else
                            cols.Item("DVIG").Total = dTRAbajador.DiasTrabajados - cols.Item("DVAC").Total - cols.Item("DPXP").Total
                        End If

                    Else
                        cols.Item("DVIG").Total = dTRAbajador.DiasTrabajados - cols.Item("DVAC").Total - cols.Item("DPXP").Total
                    End If

                Else
                    cols.Item("DVIG").Total = dTRAbajador.DiasTrabajados - cols.Item("DVAC").Total - cols.Item("DPXP").Total
                End If

            End If
' The clamp runs on every path, including captured ones, so a negative Cap1 is also stored as 0.
CALCULAR_VALOR:
            If cols.Item("DVIG").Total < 0 Then cols.Item("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & dTRAbajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region


#Region "c_DAUS_DiasAusentismos"
    ''' <summary>
    ''' Computes absence days (DAUS). When DAUS is captured, the total is the captured days plus the
    ''' worker's own DiasAusentismo, and DVIG is reduced by the captured part only. Example: Cap1 2,
    ''' DiasAusentismo 1 and DVIG 15 give DAUS 3 and DVIG 13. DVIG is not clamped here, and each
    ''' extra call subtracts Cap1 again, so this must run exactly once and after DVIG.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim dTRAbajador As CLS_TRABAJADORc

        Try
            dTRAbajador = mTRABAJADOR
            cols = mCONCEPTOS

            If cols.Item("DAUS").Cap1 <> 0 Or cols.Item("DAUS").Capturado = True Then
                cols.Item("DAUS").Total = cols.Item("DAUS").Cap1 + dTRAbajador.DiasAusentismo
                cols.Item("DVIG").Total -= cols.Item("DAUS").Cap1
            Else
                cols.Item("DAUS").Total = dTRAbajador.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
#End Region


#Region "c_DDESC_DiasDescanso"
    ''' <summary>
    ''' Copies the worker's rest days into DDESC. There is no capture check, so a captured DDESC
    ''' value is always overwritten.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim dPERiodo As CLS_PERIODO
        Dim dTRAbajador As CLS_TRABAJADORc

        Try
            cols = mCONCEPTOS
            cols("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DINCAP_DiasIncapacidad"
    ''' <summary>
    ''' Computes incapacity days (DINCAP). Unlike DAUS, a captured value replaces the worker's
    ''' DiasIncapacidad instead of adding to it, and the captured days are taken off DVIG. Like
    ''' DAUS, this must run once and after DVIG, and the result can leave DVIG negative.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing

        Try

            cols = mCONCEPTOS

            If cols.Item("DINCAP").Cap1 <> 0 Or cols.Item("DINCAP").Capturado = True Then

                cols.Item("DINCAP").Total = cols.Item("DINCAP").Cap1
                cols.Item("DVIG").Total -= cols.Item("DINCAP").Cap1

            Else

                cols.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_PIMSP_PROVISION_IMSS_()"
    ''' <summary>
    ''' Builds the employer social-security provision. The rates come from dbPORCIMSS, the work-risk
    ''' rate comes from the worker's row in gdtREgPATRONALES, and each rate is applied to a salary
    ''' base over chargeable days. Cuota fija, pension, PDP and CRP use period days minus DINCAP.
    ''' Risk, invalidez, guarderias and CV use period days minus both DINCAP and DAUS. DAUS and
    ''' DINCAP must therefore already be final when this runs.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTRAbajador As CLS_TRABAJADORc
        Dim dPERiodo As CLS_PERIODO
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim vImporte As Double

        Dim MedidaSeguridad As Double
        Dim ProvisionSeguridad As Double
        Dim PensionDiasFaltas As Double
        Dim VejezDiasFaltas As Double
        Dim API4 As Double
        Dim APINF As Double
        Dim CesantiaDiasFaltas As Double
        Dim InvalidezDiasFaltas As Double
        Dim GuarderiasDiasFaltas As Double
        Dim RetiroDiasFaltas As Double
        Dim RiesgoTrabajoDiasFaltas As Double
        Dim DiasFaltas As Integer
        Dim DiasIncapacidad As Integer
        Dim DiasAusentismo As Integer
        Dim VejezPorcentajeProvision As Double
        Dim PensionPorcentajeProvision As Double
        Dim CesantiaPorcentajeProvision As Double
        Dim GuarderiasPorcentajeProvision As Double
        Dim InvalidezPorcentajeProvision As Double
        Dim RetiroPorcentajeProvision As Double
        Dim CF As Double
        Dim CP As Double
        Dim PDP As Double
        Dim CRP As Double
        Dim IVP As Double
        Dim GUARD As Double
        Dim IVST As Double
        Dim RETIRO As Double
        Dim CV As Double
        Dim Smg As Double
        Dim RiesgoTrabajo As Double
        Dim mRows() As DataRow
        Dim mRow As DataRow
        Dim Sueldo25Smg As Double
        Dim Sueldo3Smg As Double
        Dim Topado3Smg As Double
        Dim Smge As Double

        Try
            dPERiodo = mPERIODO
            cols = mCONCEPTOS
            ' The two salary thresholds are multiples of the minimum wage. Example: with Smg 100,
            ' the 25x threshold is 2500 and the 3x threshold is 300.
            Smg = gPARAMS02.SalarioMinimoDf
            Sueldo25Smg = Smg * 25
            Sueldo3Smg = Smg * 3

            'buscamos los porcentajes de provision
            mRows = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' The rates come from the newest row dated up to the period's start. With no row,
            ' every rate stays 0 and PIMSP comes out 0. Only retiro, cvp and APINF tolerate null
            ' columns; a null in the others fails the conversion and ends in the message box.
            If mRows.Length > 0 Then
                mRow = mRows(0)
                CF = mRow.Item("cfp") ' CUOTA FIJA
                CP = mRow.Item("cpp") ' PENSION
                PDP = mRow.Item("pdp")  ' PRESTACIONES DE DINERO
                CRP = mRow.Item("crpp") ' CESANTIA
                IVP = mRow.Item("ivp") ' INVALIDEZ Y VIDA
                GUARD = mRow.Item("guard") ' GUARDERIAS
                IVST = mRow.Item("ivst") ' Invalidez y vida
                RETIRO = IIf(IsDBNull(mRow.Item("retiro")) = False, mRow.Item("retiro"), 0) ' Porcentaje de retiro
                CV = IIf(IsDBNull(mRow.Item("cvp")) = False, mRow.Item("cvp"), 0) 'cesantia y vejez
                APINF = IIf(IsDBNull(mRow.Item("APINF")) = False, mRow.Item("APINF"), 0)

            End If
            'obtenemos dias de ausentismo
            DiasFaltas = cols.Item("DAUS").Total
            ' DAUS and DINCAP are read into Integer variables and used as day counts in every
            ' component below.
            DiasIncapacidad = cols.Item("DINCAP").Total

            'buscamos riesgo de trabajo 
            mRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' Only the first row matching the worker's key is used. With no row the risk rate is
            ' 0, so the risk component adds nothing to PIMSP.
            If mRows.Length > 0 Then
                mRow = mRows(0)
                RiesgoTrabajo = mRow.Item("RIESGO_TRABAJO")
            Else
                RiesgoTrabajo = 0
            End If

            'cuota fija
            MedidaSeguridad = Smg * (dPERiodo.Dias - DiasIncapacidad) * (CF / 100)
            ' Pension is charged only on the part of the integrated salary above 3x Smg. Example:
            ' salary 400 and Smg 100 give (400 - 300) * 14 * CP / 100. A salary at or below 300
            ' gives 0.
            If mTRABAJADOR.SueldoIntegrado > Sueldo3Smg Then
                PensionDiasFaltas = ((mTRABAJADOR.SueldoIntegrado) - Sueldo3Smg) * (dPERiodo.Dias - DiasIncapacidad) * (CP / 100)
            Else
                PensionDiasFaltas = 0
            End If

            VejezDiasFaltas = ((mTRABAJADOR.SueldoIntegrado) * (dPERiodo.Dias - DiasIncapacidad) * (PDP / 100))
            CesantiaDiasFaltas = mTRABAJADOR.SueldoIntegrado * (dPERiodo.Dias - DiasIncapacidad) * (CRP / 100)

            'riesgo de trabajo
            RiesgoTrabajoDiasFaltas = mTRABAJADOR.SueldoIntegrado * (dPERiodo.Dias - (DiasIncapacidad + DiasFaltas)) * (RiesgoTrabajo / 100)

            'invalidez y vida
            If mTRABAJADOR.SueldoIntegrado >= Sueldo25Smg Then
                InvalidezDiasFaltas = Smg * IVST * (dPERiodo.Dias - (DiasIncapacidad + DiasFaltas)) * (IVP / 100)
            Else
                InvalidezDiasFaltas = mTRABAJADOR.SueldoIntegrado * (dPERiodo.Dias - (DiasIncapacidad + DiasFaltas)) * (IVP / 100)
            End If

            'guarderias
            GuarderiasDiasFaltas = mTRABAJADOR.SueldoIntegrado * (dPERiodo.Dias - (DiasIncapacidad + DiasFaltas)) * (GUARD / 100)

            'cesantia y vejez
            If mTRABAJADOR.SueldoIntegrado >= Sueldo25Smg Then
                RetiroDiasFaltas = Smg * IVST * (dPERiodo.Dias - (DiasIncapacidad + DiasFaltas)) * (CV / 100)
                API4 = Smg * IVST * (cols.Item("DVIG").Total + cols.Item("DVAC").Total + cols.Item("DPEND").Total) * (APINF / 100)
            Else
                RetiroDiasFaltas = mTRABAJADOR.SueldoIntegrado * (dPERiodo.Dias - (DiasIncapacidad + DiasFaltas)) * (CV / 100)
                API4 = mTRABAJADOR.SueldoIntegrado * (cols.Item("DVIG").Total + cols.Item("DVAC").Total + cols.Item("DPEND").Total) * (APINF / 100)
            End If

            ' PROIV and PROCV hold the invalidez and CV pieces on their own. The same amounts are
            ' also included in the PIMSP sum.
            cols.Item("PROIV").Total = InvalidezDiasFaltas
            cols.Item("PROCV").Total = RetiroDiasFaltas
            ' PIMSP is the sum of all eight components. When no rate row was found, every rate is
            ' 0 and so is this sum.
            cols.Item("PIMSP").Total = MedidaSeguridad + PensionDiasFaltas + VejezDiasFaltas + CesantiaDiasFaltas + RiesgoTrabajoDiasFaltas + InvalidezDiasFaltas + GuarderiasDiasFaltas + RetiroDiasFaltas

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_PINFP_PROVISION_INFONAVIT"
    ''' <summary>
    ''' Housing-fund provision: integrated salary times (period days minus DAUS) times a fixed 0.05.
    ''' Incapacity days are not subtracted here. Example: salary 400, 15 days and 1 absence day give
    ''' 400 * 14 * 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTRAbajador As CLS_TRABAJADORc
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim vImporte As Double
        Dim DiasFaltas As Integer

        Try

            dTRAbajador = mTRABAJADOR
            cols = mCONCEPTOS

            'obtenemos dias de ausentismo
            DiasFaltas = cols.Item("DAUS").Total
            cols.Item("PINFP").Total = dTRAbajador.SueldoIntegrado * (mPERIODO.Dias - DiasFaltas) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_PROAG_PROVISION_AGUINALDO_"
    ''' <summary>
    ''' Year-end bonus provision into PROAG. Seniority is the calendar-year difference plus 1, so a
    ''' worker in the first year counts as 1. DateDiff counts year boundaries, so a hire in December
    ''' with the period ending the next January already counts as 2. Seniority and worker type pick
    ''' the bonus days from dbTIPOSINTEGRACION. With no matching row, vDaguinaldo stays 0 and PROAG
    ''' is set to 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTRAbajador As CLS_TRABAJADORc
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim vImporte As Double
        Dim DiasAusentismo As Integer
        Dim antiguedad As Integer
        Dim dias_aguinaldo As Integer
        Dim vDaguinaldo As Double
        Dim mrows() As DataRow
        Dim mrow As DataRow


        Try

            dTRAbajador = mTRABAJADOR
            cols = mCONCEPTOS

            antiguedad = DateDiff(DateInterval.Year, dTRAbajador.FechaIngreso, mPERIODO.FechaFinal, vbSunday, FirstWeekOfYear.Jan1) + 1

            'obtenemos dias de aguinaldo de la tabla de antiguedades 
            mrows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & dTRAbajador.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If mrows.Length > 0 Then
                mrow = mrows(0)
                dias_aguinaldo = mrow.Item("dias_aguinaldo")
                ' The yearly entitlement is prorated by the days paid in the period. Example: 15
                ' bonus days, DVIG + DVAC + DPEND of 15 and a daily salary of 200 give 15 / 365 *
                ' 15 * 200 ≈ 123.29.
                vDaguinaldo = dias_aguinaldo / 365 * (cols.Item("DVIG").Total + cols.Item("DVAC").Total + cols.Item("DPEND").Total) * dTRAbajador.SueldoDiario
            End If

            cols.Item("PROAG").Total = vDaguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_AGUI_PROVISION_AGUINALDO_"
    ''' <summary>
    ''' Performs the same seniority lookup and prorated bonus calculation as the PROAG routine, but
    ''' stores the result in AGUI. If both run, both concepts hold the same amount.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim vImporte As Double
        Dim antiguedad As Integer
        Dim dias_aguinaldo As Integer
        Dim vDaguinaldo As Double
        Dim mrows() As DataRow
        Dim mrow As DataRow


        Try
            cols = mCONCEPTOS

            'buscamos antiguedad por fecha de finalizacion del periodo
            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, vbSunday, FirstWeekOfYear.Jan1) + 1

            'obtenemos dias de aguinaldo de la tabla de antiguedades 
            mrows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If mrows.Length > 0 Then
                mrow = mrows(0)
                dias_aguinaldo = mrow.Item("dias_aguinaldo")
                vDaguinaldo = dias_aguinaldo / 365 * (cols.Item("DVIG").Total + cols.Item("DVAC").Total + cols.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If


            cols.Item("AGUI").Total = vDaguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_PVAC_PROVISION_VACACIONES_"
    ''' <summary>
    ''' Vacation provision into PVAC. It uses the same seniority lookup, but takes dias_vacaciones
    ''' from the row. Example: 12 vacation days, 15 paid days and a salary of 200 give 12 / 365 * 15
    ''' * 200 ≈ 98.63. With no matching row, PVAC is set to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTRAbajador As CLS_TRABAJADORc
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim vImporte As Double
        Dim DiasFaltas As Integer
        Dim antiguedad As Integer
        Dim dias_aguinaldo As Integer
        Dim dias_vacaciones As Integer
        Dim vDaguinaldo As Double
        Dim mrows() As DataRow
        Dim mrow As DataRow

        Try

            dTRAbajador = mTRABAJADOR
            cols = mCONCEPTOS

            antiguedad = DateDiff(DateInterval.Year, dTRAbajador.FechaIngreso, mPERIODO.FechaFinal, vbSunday, FirstWeekOfYear.Jan1) + 1

            'obtenemos dias de vacaciones de la tabla de antiguedades 
            mrows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & dTRAbajador.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If mrows.Length > 0 Then
                mrow = mrows(0)
                dias_vacaciones = mrow.Item("dias_vacaciones")
                vDaguinaldo = dias_vacaciones / 365 * (cols.Item("DVIG").Total + cols.Item("DVAC").Total + cols.Item("DPEND").Total) * dTRAbajador.SueldoDiario
            End If

            cols.Item("PVAC").Total = vDaguinaldo


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_PROPV_PROVISION_PRIMA_VACACIONES_"
    ''' <summary>
    ''' Vacation-premium provision: the vacation provision scaled by porcentaje_prima from the same
    ''' row. Example: 12 days, 15 paid days, salary 200 and a premium of 25 give about 98.63 * 0.25
    ''' ≈ 24.66. With no matching row, PROPV is 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTRAbajador As CLS_TRABAJADORc
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim vImporte As Double
        Dim DiasFaltas As Integer
        Dim antiguedad As Integer
        Dim dias_aguinaldo As Integer
        Dim dias_vacaciones As Integer
        Dim Propv As Double
        Dim porcentaje_prima As Double
        Dim mrows() As DataRow
        Dim mrow As DataRow

        Try

            dTRAbajador = mTRABAJADOR
            cols = mCONCEPTOS

            antiguedad = DateDiff(DateInterval.Year, dTRAbajador.FechaIngreso, mPERIODO.FechaFinal, vbSunday, FirstWeekOfYear.Jan1) + 1

            'obtenemos dias de vacaciones y prima vacacional de la tabla de antiguedades 
            mrows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & dTRAbajador.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If mrows.Length > 0 Then
                mrow = mrows(0)
                dias_vacaciones = mrow.Item("dias_vacaciones")
                porcentaje_prima = mrow.Item("porcentaje_prima")
                Propv = dias_vacaciones / 365 * ((cols.Item("DVIG").Total) + (cols.Item("DVAC").Total) + cols.Item("DPEND").Total) * dTRAbajador.SueldoDiario * (porcentaje_prima / 100)
            End If
            cols.Item("PROPV").Total = Propv
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_SAR_PROVISION_SAR_"
    ''' <summary>
    ''' Retirement provision: integrated salary times (period days minus DAUS) times a fixed 0.02.
    ''' Example: salary 400, 15 days and 1 absence day give 400 * 14 * 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim vImporte As Double
        Dim DiasFaltas As Integer
        Dim sar As Double
        Dim SalarioArea As Double
        Dim Faltas As Integer
        Dim mrows() As DataRow
        Dim mrow As DataRow

        Try

            cols = mCONCEPTOS

            'obtenemos dias de ausentismo
            DiasFaltas = cols.Item("DAUS").Total
            sar = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DiasFaltas) * 0.02

            cols.Item("SAR").Total = sar

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "c_PERC_PERCEPCIONES_"
    ''' <summary>
    ''' Totals perceptions. PERC is reset first so that repeated runs do not accumulate. Then the
    ''' Total of every concept typed "P" with Totaliza set is added. Every perception must be final
    ''' before this runs, because CHEQ, CHEQ1 and TOTA read the result.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MCONCEPTO As CLS_CONCEPTO

        Try

            'inicializamos el concepto
            mCONCEPTOS.Item("PERC").Total = 0

            For Each MCONCEPTO In mCONCEPTOS


                If MCONCEPTO.TipoConcepto.Trim = "P" And MCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += MCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "c_DEDU_DEDUCCIONES_"
    ''' <summary>
    ''' Totals deductions the same way as PERC, for concepts typed "D" with Totaliza set. It resets
    ''' DEDU to 0 first so that reruns start clean.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MCONCEPTO As CLS_CONCEPTO

        Try

            'inicializamos el concepto
            mCONCEPTOS.Item("DEDU").Total = 0

            For Each MCONCEPTO In mCONCEPTOS


                If MCONCEPTO.TipoConcepto.Trim = "D" And MCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += MCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_CHEQ_NOMINA_ELECTRONICA_"
    ''' <summary>
    ''' Net pay for card or check payment: PERC minus DEDU, matched case-insensitively after
    ''' trimming. For any other payment type CHEQ is left exactly as it was, not zeroed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing

        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                cols = mCONCEPTOS
                cols.Item("CHEQ").Total = cols.Item("PERC").Total - cols.Item("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_CHEQ1_MONEDA_EXTRANJERA_"
    ''' <summary>
    ''' Same payment-type test as CHEQ. Instead of the full DEDU sum, only concepts 51, 59, 65 and
    ''' REDO are taken off PERC, so deductions outside those four stay in CHEQ1. All four codes must
    ''' exist in the collection, or the lookup fails and the message box appears.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing

        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                cols = mCONCEPTOS
                cols.Item("CHEQ1").Total = cols.Item("PERC").Total - (cols.Item("51").Total + cols.Item("59").Total + cols.Item("65").Total + cols.Item("REDO").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_TOTA_NOMINA_EN_EFECTIVO_"
    ''' <summary>
    ''' Net pay for cash payment, using the same PERC minus DEDU formula. A worker's TipoPago
    ''' matches either this test or the card/check test, never both, so at most one of TOTA and CHEQ
    ''' is written per worker.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cols As CLS_COLLECTION_CONCEPTOS = Nothing

        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                cols = mCONCEPTOS
                cols.Item("TOTA").Total = cols.Item("PERC").Total - cols.Item("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_EXEN_EXENTOS_NOMINA_"
    ''' <summary>
    ''' Sums the Exento amount of every concept in the collection, with no filter on type or
    ''' Totaliza. The sum is built in a local variable and stored once, so EXEN's previous Total
    ''' does not feed into the new value.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTotalExento As Double
        Dim Concept As CLS_CONCEPTO

        Try

            mTotalExento = 0

            For Each Concept In mCONCEPTOS
                mTotalExento += Concept.Exento
            Next

            mCONCEPTOS.Item("EXEN").Total = mTotalExento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_EXEN_DEDUCIBLE_"
    ''' <summary>
    ''' Splits EXEN by the subsidy factor: EXDED gets the factor's share and EXNDE gets the rest.
    ''' Example: EXEN 1000 and factor 30 give 300 and 700. When the factor is 0, the function exits
    ''' early and both concepts keep their previous totals. EXEN must be computed before this runs.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLS As CLS_COLLECTION_CONCEPTOS = Nothing


        Dim Deducible As Double
        Dim NoDeducible As Double
        Dim porcentaje As Double

        Try
            mCOLS = mCONCEPTOS

            If gPARAMS02.FactorSubcidio = 0 Then Exit Function 'NO APLICA

            porcentaje = gPARAMS02.FactorSubcidio / 100

            Deducible = mCOLS.Item("EXEN").Total * porcentaje
            NoDeducible = mCOLS.Item("EXEN").Total - Deducible

            mCOLS.Item("EXDED").Total = Deducible
            mCOLS.Item("EXNDE").Total = NoDeducible

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
