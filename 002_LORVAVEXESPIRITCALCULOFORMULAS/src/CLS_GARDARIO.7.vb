' Computes payroll concept totals for one worker in one period, reading and writing the Total of
' entries in a concept collection keyed by concept code. The methods depend on each other through
' that shared collection, so call order matters: DVIG must be set before DAUS and DINCAP subtract
' captured days from it, and the day counts must be final before the provisions read them. PERC
' and DEDU must be summed before CHEQ, CHEQ1 or TOTA, and EXEN before the deductible split. Rates
' come from the global tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION and from
' gPARAMS02. Each method catches its own exceptions and shows a message box, so a failure leaves
' earlier writes in place and the run continues.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONTROLES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_GARDARIO
    Implements I_FORMULARIO

    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim c As Integer = 0
        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCONC = mCONCEPTOS
            ' A captured value wins even when it is zero, because Capturado alone selects this
            ' branch. Or is not short-circuiting, so both sides are always evaluated.
            If mCONC("DVIG").Cap1 <> 0 Or mCONC("DVIG").Capturado = True Then
                mCONC("DVIG").Total = mCONC("DVIG").Cap1
            ElseIf mCONC("50").Capturado = True Then
                ' When concept 50 is captured, DVIG is fixed at 15 days, whatever the worker's day
                ' count.
                mCONC("DVIG").Total = 15
            ElseIf gPARAMS02.PagoConfianza = True Then
                If (mTRAB.TipoTrabajador.Trim = "CA" Or mTRAB.TipoTrabajador.Trim = "CAA") And mPER.IsMesFin Then
                    If mPER.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
                        ' Worked days minus vacation days (DVAC) and DPXP days: 15 worked, 2 DVAC
                        ' and 1 DPXP give 12. DVAC and DPXP must already hold this period's
                        ' totals.
                        mCONC("DVIG").Total = mTRAB.DiasTrabajados - mCONC("DVAC").Total - mCONC("DPXP").Total
                    Else
                        mCONC("DVIG").Total = mTRAB.DiasTrabajados - mCONC("DVAC").Total - mCONC("DPXP").Total
                    End If
                Else
                    mCONC("DVIG").Total = mTRAB.DiasTrabajados - mCONC("DVAC").Total - mCONC("DPXP").Total
                End If
            Else
                mCONC("DVIG").Total = mTRAB.DiasTrabajados - mCONC("DVAC").Total - mCONC("DPXP").Total
            End If
            ' Subtracting DVAC and DPXP can go below zero, for example 3 worked days with 5
            ' vacation days gives -2, which is clamped to 0.
            If mCONC("DVIG").Total < 0 Then
                mCONC("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            mCONC = mCONCEPTOS
            ' Must run after c_DVIG_DiasTrabajados, because the DVIG total it reduces would
            ' otherwise be overwritten.
            If mCONC("DAUS").Cap1 <> 0 Or mCONC("DAUS").Capturado Then
                ' The captured days are added to the worker's own absence days, but only the
                ' captured part is taken off DVIG: Cap1 2 and DiasAusentismo 1 give DAUS 3, and
                ' DVIG drops by 2.
                mCONC("DAUS").Total = mCONC("DAUS").Cap1 + mTRAB.DiasAusentismo
                mCONC("DVIG").Total -= mCONC("DAUS").Cap1
            Else
                mCONC("DAUS").Total = mTRAB.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Try
            mCONC = mCONCEPTOS
            mCONC("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Try
            mCONC = mCONCEPTOS
            If mCONC("DINCAP").Cap1 <> 0 Or mCONC("DINCAP").Capturado Then
                ' Unlike DAUS, a captured incapacity replaces the worker's DiasIncapacidad instead
                ' of being added to it, and DVIG is reduced by the captured amount.
                mCONC("DINCAP").Total = mCONC("DINCAP").Cap1
                mCONC("DVIG").Total -= mCONC("DINCAP").Cap1
            Else
                mCONC("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mPorcentajeCuotaSocial, mCuotaFijaPatron, mCuotaPatron, mCuotaSocial, mPorcentajePrestacionDineroPatron As Double
        Dim mCuotaRetiroPatron, mPorcenCuotaVivienda, mCuotaVivienda, mTasaPropAnoVida, mTasaPropAnoCe, mPorcenInvDef As Double
        Dim x As Double
        Dim a, p As Integer

        Dim c As System.Data.DataRow
        Dim arr() As System.Data.DataRow
        Dim rows As System.Data.DataRow()
        Dim tasa_riesgo_trabajo As Double
        Dim cuota_retiro As Double
        Dim cuota_guarderia As Double
        Dim guarderia As Double
        Dim reti As Double
        Dim pp As Double
        Dim pdp As Double
        Dim apinf As Double
        Dim ivst As Double
        Dim _SBASE, _TOPE4, _SIETEMIN As Double

        Try
            mPER = mPERIODO
            mCONC = mCONCEPTOS
            _SBASE = gPARAMS02.SalarioMinimoDf
            ' Both limits are multiples of the base salary. With a base of 100, the upper cap is
            ' 2500 and the threshold for the excess-based charge is 300.
            _TOPE4 = _SBASE * 25
            _SIETEMIN = _SBASE * 3
            'PORCENTAJES IMSS
            arr = dbPORCIMSS.Select("FECHA<=#" & mPER.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

            ' The filter keeps rows dated on or before the period start, sorted newest first, so
            ' arr(0) is the rate set in force. If no row matches, every rate stays 0 and most
            ' terms below become 0.
            If arr.Length > 0 Then
                ' Si encontró el dato
                c = arr(0)
                mPorcentajeCuotaSocial = c("cfp")
                mPorcentajePrestacionDineroPatron = c("cpp")
                pdp = c("pdp")
                mPorcenCuotaVivienda = c("crpp")
                cuota_retiro = c("ivp")
                cuota_guarderia = c("guard")
                ivst = c("ivst")
                ' Only retiro, cvp and APINF are checked for DBNull and default to 0; the other
                ' columns are read directly.
                If System.DBNull.Value.Equals(c("retiro")) = False Then
                    reti = c("retiro")
                Else
                    reti = 0
                End If

                If System.DBNull.Value.Equals(c("cvp")) = False Then
                    pp = c("cvp")
                Else
                    pp = 0
                End If

                If System.DBNull.Value.Equals(c("APINF")) = False Then
                    apinf = c("APINF")
                Else
                    apinf = 0
                End If
            End If
            ' CType to Integer rounds to the nearest integer, with halves going to the even
            ' neighbour, so 2.5 absence days count as 2.
            a = CType(mCONC("DAUS").Total, Integer)
            p = CType(mCONC("DINCAP").Total, Integer)

            rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
            ' A worker with no employer-registration row gets a rate of 0, which zeroes
            ' mCuotaRetiroPatron.
            If rows.Length > 0 Then
                ' Si encontró el dato

                c = rows(0)
                tasa_riesgo_trabajo = c("RIESGO_TRABAJO")
            Else
                tasa_riesgo_trabajo = 0
            End If

            ' Base salary times paid days (period days minus incapacity) times the percentage.
            ' Base 100, 15 days, 1 incapacity day and cfp 20 give 100 × 14 × 0.20 = 280.
            x = _SBASE * (mPER.Dias - p) * (mPorcentajeCuotaSocial / 100)
            ' Only the part of the integrated salary above three base salaries is charged. An
            ' integrated salary of 400 on a base of 100 charges 100 per day.
            If mTRABAJADOR.SueldoIntegrado > _SIETEMIN Then
                mCuotaFijaPatron = (mTRABAJADOR.SueldoIntegrado - _SIETEMIN) * (mPER.Dias - p) * (mPorcentajePrestacionDineroPatron / 100)
            Else
                mCuotaFijaPatron = 0
            End If

            mCuotaPatron = mTRABAJADOR.SueldoIntegrado * (mPER.Dias - p) * (pdp / 100)
            mCuotaSocial = mTRABAJADOR.SueldoIntegrado * (mPER.Dias - p) * (mPorcenCuotaVivienda / 100)
            ' From here on, the terms exclude both incapacity and absence days (p + a), while the
            ' terms above exclude incapacity only.
            mCuotaRetiroPatron = mTRABAJADOR.SueldoIntegrado * (mPER.Dias - (p + a)) * (tasa_riesgo_trabajo / 100)
            ' At or above 25 base salaries, the daily amount is replaced by _SBASE × ivst instead
            ' of the integrated salary, which caps this term.
            If mTRABAJADOR.SueldoIntegrado >= _TOPE4 Then
                mCuotaVivienda = _SBASE * ivst * (mPER.Dias - (p + a)) * (cuota_retiro / 100)
            Else
                mCuotaVivienda = mTRABAJADOR.SueldoIntegrado * (mPER.Dias - (p + a)) * (cuota_retiro / 100)
            End If

            mTasaPropAnoCe = mTRABAJADOR.SueldoIntegrado * (mPER.Dias - (p + a)) * (cuota_guarderia / 100)
            If mTRABAJADOR.SueldoIntegrado >= _TOPE4 Then
                mTasaPropAnoVida = _SBASE * ivst * (mPER.Dias - (p + a)) * (pp / 100)
                mPorcenInvDef = _SBASE * ivst * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * (apinf / 100)

            Else
                mTasaPropAnoVida = mTRABAJADOR.SueldoIntegrado * (mPER.Dias - (p + a)) * (pp / 100)
                mPorcenInvDef = mTRABAJADOR.SueldoIntegrado * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * (apinf / 100)

            End If

            ' PROIV and PROCV store two of the components separately; the same amounts are also
            ' included in the PIMSP sum below.
            mCONC("PROIV").Total = mCuotaVivienda
            mCONC("PROCV").Total = mTasaPropAnoVida
            mCONC("PIMSP").Total = x + mCuotaFijaPatron + mCuotaPatron + mCuotaSocial + mCuotaRetiroPatron + mCuotaVivienda + mTasaPropAnoCe + mTasaPropAnoVida

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc
        Dim a As Integer
        Try
            mTRAB = mTRABAJADOR
            mCONC = mCONCEPTOS
            a = CType(mCONC("DAUS").Total, Integer)
            ' A fixed 5% of the integrated salary over the non-absent days: 500 × (15 − 1) × 0.05
            ' = 350.
            mCONC("PINFP").Total = mTRAB.SueldoIntegrado * (mPERIODO.Dias - a) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Dim A As Integer
        Dim mDIAS_IMP_AG As Integer
        Dim mPROAG As Double
        Dim rows As System.Data.DataRow()

        Try
            mCONC = mCONCEPTOS
            ' DateDiff by year counts calendar-year boundaries crossed, not full years. A December
            ' hire with a period ending the next January yields 1, plus 1 gives seniority 2.
            A = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

            ' The antiguedad column is compared as text, so the lookup needs an exact match
            ' between the integration type and the computed seniority.
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & CStr(A) & "'")

            If rows.Length > 0 Then
                mDIAS_IMP_AG = CType(rows(0)("dias_aguinaldo"), Integer)
                ' Annual bonus days are prorated over the paid days (DVIG + DVAC + DPEND) at the
                ' daily salary. 15 days, 15 paid days and 200 daily give 15 / 365 × 15 × 200 ≈
                ' 123.29.
                mPROAG = (mDIAS_IMP_AG / 365) * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' When no table row matches, mPROAG is still 0, so PROAG is written as 0 rather than
            ' left unchanged.
            mCONC("PROAG").Total = mPROAG
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Dim A As Integer
        Dim mDIAS_IMP_AG As Integer
        Dim mPROAG As Double
        Dim rows As System.Data.DataRow()

        Try
            mCONC = mCONCEPTOS
            A = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & CStr(A) & "'")

            If rows.Length > 0 Then
                ' Si encontró el dato
                mDIAS_IMP_AG = CType(rows(0)("dias_aguinaldo"), Integer)
                ' Same lookup and formula as the PROAG provision, but the result is written to
                ' AGUI.
                mPROAG = (mDIAS_IMP_AG / 365) * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            mCONC("AGUI").Total = mPROAG
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim A, mDIAS_VACS As Integer
        Dim mPVAC As Double
        Dim rows As System.Data.DataRow()

        Try
            mCONC = mCONCEPTOS
            A = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & CStr(A) & "'")
            If rows.Length > 0 Then
                ' Si encontró el dato
                mDIAS_VACS = CType(rows(0)("dias_vacaciones"), Integer)
                ' Vacation days are prorated the same way: 12 days, 15 paid days and 200 daily
                ' give 12 / 365 × 15 × 200 ≈ 98.63.
                mPVAC = (mDIAS_VACS / 365) * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            mCONC("PVAC").Total = mPVAC
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim A, mDIAS_VACS As Integer

        Dim mPRIMA_VACAS, DIASVACACIONES As Double

        Dim rows As System.Data.DataRow()
        Try
            mCONC = mCONCEPTOS
            A = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & CStr(A) & "'")
            If rows.Length > 0 Then
                ' Si encontró el dato
                mDIAS_VACS = CType(rows(0)("dias_vacaciones"), Integer)
                DIASVACACIONES = CType(rows(0)("porcentaje_prima"), Double)

                ' The prorated vacation amount is scaled by porcentaje_prima, so a 25% rate on
                ' 98.63 gives about 24.66.
                mPRIMA_VACAS = ((mDIAS_VACS / 365) * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (DIASVACACIONES / 100)
            End If
            mCONC("PROPV").Total = mPRIMA_VACAS
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim PV_Retiro, sar As Double
        Dim rows As System.Data.DataRow()

        Dim d, a As Integer
        Try
            mCONC = mCONCEPTOS
            a = CType(mCONC("DAUS").Total, Integer)
            ' 2% of the integrated salary over non-absent days, using the same rounded DAUS count
            ' as the INFONAVIT provision.
            sar = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - a) * 0.02
            mCONC("SAR").Total = sar
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_CONCEPTO
        Try
            ' The total is reset first so that running the calculation again does not add to the
            ' previous result.
            mCONCEPTOS("PERC").Total = 0
            For Each C In mCONCEPTOS
                ' Only type P concepts flagged Totaliza are summed, using whatever totals they
                ' hold at this point, so every perception must already be calculated.
                If C.TipoConcepto.Trim() = "P" And C.Totaliza Then
                    mCONCEPTOS("PERC").Total = mCONCEPTOS("PERC").Total + C.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each C In mCONCEPTOS
                If C.TipoConcepto.Trim() = "D" And C.Totaliza Then
                    mCONCEPTOS("DEDU").Total = mCONCEPTOS("DEDU").Total + C.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Try
            ' Payment type is compared after trimming and upper-casing. For any other type, CHEQ
            ' keeps its previous total rather than being cleared.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONC = mCONCEPTOS
                mCONC("CHEQ").Total = mCONC("PERC").Total - mCONC("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONC = mCONCEPTOS
                ' Net pay here subtracts only concepts 51, 59, 65 and REDO from perceptions,
                ' instead of the full DEDU total.
                mCONC("CHEQ1").Total = mCONC("PERC").Total - (mCONC("51").Total + mCONC("59").Total + mCONC("65").Total + mCONC("REDO").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Try
            ' Cash pay is the mirror of CHEQ: the same net amount, written to TOTA only for
            ' EFECTIVO workers.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                mCONC = mCONCEPTOS
                mCONC("TOTA").Total = mCONC("PERC").Total - mCONC("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim d As Double
        Dim C As CLS_CONCEPTO
        Try
            d = 0.0
            ' Every concept's Exento is summed regardless of type or Totaliza flag.
            For Each C In mCONCEPTOS
                d += C.Exento
            Next
            mCONCEPTOS("EXEN").Total = d
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Try
            mCONC = mCONCEPTOS

            ' With a factor of 0, EXDED and EXNDE are not touched and keep their earlier totals.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim Factor, FactorDeducible, IsptNeto As Double

                Factor = gPARAMS02.FactorSubcidio / 100
                ' EXEN is split by the percentage: EXEN 1000 and FactorSubcidio 30 give EXDED 300
                ' and EXNDE 700, so the two always add back to EXEN.
                FactorDeducible = mCONC("EXEN").Total * Factor
                IsptNeto = mCONC("EXEN").Total - FactorDeducible

                mCONC("EXDED").Total = FactorDeducible
                mCONC("EXNDE").Total = IsptNeto
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

End Class
