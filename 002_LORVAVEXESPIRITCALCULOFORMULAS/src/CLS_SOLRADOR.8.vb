' Computes one worker's payroll concepts for a period, with each method reading and writing the
' Total, Cap1, Exento and Gravado fields of entries in the shared CONCEPTOS collection, keyed by
' short codes. Day counts come first, taken from captured values or worker properties: vacation,
' absence, rest, incapacity, special permission, valid days and seventh day. Later methods read
' those totals to build the 49 exemption and the PIMSP, PINFP, PROAG, AGUI and PVAC provisions.
' Call order matters because c_DVIG reads DVAC and DDESC, c_SEPD rewrites DAUS and the absence-day
' totals, and c_PIMSP and c_PINFP read DAUS afterwards. Every method catches its exceptions and
' shows a MessageBox instead of rethrowing, so concepts written before the failure keep their new
' values.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.DateAndTime
Imports Consoft_Logic.mod_funciones

Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

#Region " CONCEPTOS "

    ''' <summary>
    ''' Adds each concept listed in gPARAMS02.ConceptosPrevisionSocial onto 49, caps the exempt part
    ''' at the truncated minimum wage times paid days, and sends the rest to PGR1. Totals are added
    ''' onto whatever 49, EXEN and PGR1 already hold. Example: sm 200.5 and 15 days give a cap of
    ''' 3007. If 49 reaches 3500, then EX49 is 3007 and 493 goes to PGR1 and to Gravado.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Paid days are DNOM plus DPEND. Assigning the sum to an Integer rounds any fractional
            ' total to a whole number.
            Dim _diasf As Integer = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total

            Dim sm As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            Dim exento_puma As Double = sm * _diasf
            ' The Double is converted to Decimal and truncated, so 3007.5 becomes 3007 and
            ' fractions of currency never count as exempt.
            exento_puma = Decimal.Truncate(exento_puma)
            For Each c As Object In gPARAMS02.ConceptosPrevisionSocial
                CONCEPTOS("49").Total += CONCEPTOS(c).Total
            Next
            ' Takes the smaller of the accumulated 49 total and the cap, so EX49 never exceeds
            ' exento_puma.
            Dim _Exento49 As Double = IIf(CONCEPTOS("49").Total <= exento_puma, CONCEPTOS("49").Total, exento_puma)
            CONCEPTOS("EX49").Total = _Exento49
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX49").Total
            CONCEPTOS("PGR1").Total += CONCEPTOS("49").Total - CONCEPTOS("EX49").Total
            CONCEPTOS("49").Exento = _Exento49
            CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC from the captured Cap1 when the concept is captured, or from the worker's vacation
    ''' days otherwise. A zero in either source leaves the existing Total untouched rather than
    ''' writing 0.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim v As Integer = 0
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVAC").Capturado Then
                If CONCEPTOS("DVAC").Cap1 <> 0 Then CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else
                v = TRABAJADOR.DiasVacaciones
                If v > 0 Then  'Si tiene días el trabajador
                    CONCEPTOS("DVAC").Total = v
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG, the valid days. A captured Cap1 is used as is, even when it is zero.
    ''' Otherwise the result is the worker's days worked minus vacation, DIASC, rest and DPXP days.
    ''' Example: 7 worked, 2 vacation and 1 rest give 4.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasNo As Double = 0
        Dim DiasSi As Double = 0
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                ' DiasNo holds the days subtracted from the days worked. DiasSi sums the
                ' absence-type days, and it is only used for the 15-day rule below.
                DiasNo = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DDESC").Total + CONCEPTOS("DPXP").Total
                DiasSi = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - DiasNo

                If (TRABAJADOR.ClaveTipoNomina.Trim = "1" And (CONCEPTOS("DVIG").Total > 6 And Not PERIODO.IsAnioFin)) Then

                End If
                ' With PagoVigencia "NO", only payroll type "2" with 15 or more DiasSi changes the
                ' result, forcing DVIG to 15. The other branches leave DVIG as computed.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If (TRABAJADOR.ClaveTipoNomina.Trim = "1" And (DiasSi >= 6 And Not PERIODO.IsAnioFin)) Then

                    ElseIf (TRABAJADOR.ClaveTipoNomina.Trim = "2" And (DiasSi >= 15)) Then
                        CONCEPTOS("DVIG").Total = 15
                    Else

                    End If
                End If
                ' When the subtracted days exceed the days worked, the negative result is clipped
                ' to 0.
                If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the seventh-day concept as one sixth of the days. It must run after DVIG and DAUS
    ''' are set, because it rewrites DAUS, which c_PIMSP and c_PINFP read later.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim s As Integer = 0
        Dim septimo As Object
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                septimo = CONCEPTOS("DNOM").Total / 6
            Else
                septimo = CONCEPTOS("DVIG").Total / 6
            End If
            ' Cap1 keeps DNOM/6 and Total keeps DVIG/6. Example: DVIG 6 gives SEPD Total 1.
            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6

            ' Rescaling happens only when PagoVigencia is "NO" and fewer than 7 absence days are
            ' recorded. Any other case, including every case where PagoVigencia is not "NO", sets
            ' DAUS to 7.
            If gPARAMS02.PagoVigencia = "NO" And CONCEPTOS("DAUS").Total < 7 Then
                ' Each day total of at least 1 is multiplied by 1.1666, so 3 becomes 3.4998. A
                ' total below 1, such as 0.5, becomes 0.
                CONCEPTOS("DIASF").Total = IIf(CONCEPTOS("DIASF").Total >= 1, CONCEPTOS("DIASF").Total * 1.1666, 0)
                CONCEPTOS("DIASM").Total = IIf(CONCEPTOS("DIASM").Total >= 1, CONCEPTOS("DIASM").Total * 1.1666, 0)
                CONCEPTOS("DIAST").Total = IIf(CONCEPTOS("DIAST").Total >= 1, CONCEPTOS("DIAST").Total * 1.1666, 0)
                CONCEPTOS("DIASO").Total = IIf(CONCEPTOS("DIASO").Total >= 1, CONCEPTOS("DIASO").Total * 1.1666, 0)
                CONCEPTOS("DIASP").Total = IIf(CONCEPTOS("DIASP").Total >= 1, CONCEPTOS("DIASP").Total * 1.1666, 0)
                CONCEPTOS("DIASR").Total = IIf(CONCEPTOS("DIASR").Total >= 1, CONCEPTOS("DIASR").Total * 1.1666, 0)
                CONCEPTOS("DIASS").Total = IIf(CONCEPTOS("DIASS").Total >= 1, CONCEPTOS("DIASS").Total * 1.1666, 0)
                CONCEPTOS("DIASC").Total = IIf(CONCEPTOS("DIASC").Total >= 1, CONCEPTOS("DIASC").Total * 1.1666, 0)
                CONCEPTOS("DDESC").Total = IIf(CONCEPTOS("DDESC").Total >= 1, CONCEPTOS("DDESC").Total * 1.1666, 0)
                CONCEPTOS("DIASX").Total = IIf(CONCEPTOS("DIASX").Total >= 1, CONCEPTOS("DIASX").Total * 1.1666, 0)
                ' DAUS is rebuilt from the rescaled totals plus the unscaled DINCAP. DIASC, DDESC
                ' and DIASX are scaled but left out of this sum.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            Else
                CONCEPTOS("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap1, or a captured concept, sets DAUS from Cap1, and a captured zero does write
    ''' 0. Otherwise DAUS comes from the worker's absence days.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type PE dated within the period, both ends included.
    ''' Each matching row counts as one day, so two rows on the same date count twice.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dt As DataTable
            Dim dts() As DataRow
            Dim total As Integer
            Dim filtro As String
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & PERIODO.FechaInicial & "   FechaFinal : " & PERIODO.FechaFinal)
            dt = TRABAJADOR.GetAusentismos
            ' When the worker has no absence table, total keeps its default of 0 and DPE is set to
            ' 0.
            If Not dt Is Nothing Then

                ' DataTable.Select expects date literals wrapped in # and written month first.
                filtro = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('PE'))"
                dts = dt.Select(filtro)
                total = dts.Length

            End If
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & PERIODO.FechaInicial & "   FechaFinal : " & PERIODO.FechaFinal & "  total: " & total)
            CONCEPTOS("DPE").Total = total
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DDESC always comes from the worker. Unlike DAUS and DINCAP, it has no capture override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            CONCEPTOS("DDESC").Total = TRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same override rule as c_DAUS: a nonzero or captured Cap1 wins, and the worker's
    ''' incapacity days are the fallback.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = TRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the PIMSP provision from eight parts, each a daily base times days times a percentage
    ''' rate. Bases are capped at 3 and 25 times the minimum wage taken from
    ''' gPARAMS02.SalarioMinimoDf.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim salmin As Double = gPARAMS02.SalarioMinimoDf
            Dim smimss_limit As Double = salmin * 25
            Dim smimss_limit2 As Double = salmin * 3
            ' Rates come from the newest row dated on or before the period's start. If no row
            ' matches, every rate stays 0 and the provision is 0.
            Dim drsP() As DataRow = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            Dim p_cfp As Double
            Dim p_cpp As Double
            Dim p_pdp As Double
            Dim p_crpp As Double
            Dim p_ivp As Double
            Dim p_guard As Double
            Dim apinf As Double
            Dim p_ivst As Double
            Dim p_retir As Double
            Dim cvp As Double
            If drsP.Length > 0 Then
                Dim drP As DataRow = drsP(0)
                ' These seven columns are read without a DBNull check, so a null in any of them
                ' throws and ends up in the catch. retiro, cvp and APINF fall back to 0.
                p_cfp = drP("cfp")
                p_cpp = drP("cpp")
                p_pdp = drP("pdp")
                p_crpp = drP("crpp")
                p_ivp = drP("ivp")
                p_guard = drP("guard")
                p_ivst = drP("ivst")
                p_retir = IIf(Not IsDBNull(drP("retiro")), drP("retiro"), 0)
                cvp = IIf(Not IsDBNull(drP("cvp")), drP("cvp"), 0)
                apinf = IIf(Not IsDBNull(drP("APINF")), drP("APINF"), 0)
            End If

            Dim f_impm As Double
            Dim f_impd As Double
            ' DAUS may be fractional after c_SEPD rescales it. The Integer conversion rounds it,
            ' so 3.4998 becomes 3.
            Dim n_faltas As Integer = CONCEPTOS("DAUS").Total
            Dim n_incap As Integer = CONCEPTOS("DINCAP").Total
            'RIESGO DE TRABAJO ***************************

            Dim riesgo As Double
            ' The work-risk rate comes from the first employer-register row for this worker's
            ' Clave, or 0 when no row exists.
            Dim drsRT() As DataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If drsRT.Length > 0 Then
                Dim drRT As DataRow = drsRT(0)
                riesgo = drRT("RIESGO_TRABAJO")
            Else
                riesgo = 0
            End If

            ' Example: salmin 100, a 15-day period, 2 incapacity days and p_cfp 20 give 100 × 13 ×
            ' 0.2 = 260.
            Dim f_cfp As Double = salmin * (PERIODO.Dias - n_incap) * (p_cfp / 100)

            Dim f_cpp As Double

            ' Only the part of the integrated salary above three minimum wages is charged.
            ' Example: a salary of 500 with salmin 100 charges (500 − 300) × days × rate.
            If mTRABAJADOR.SueldoIntegrado > smimss_limit2 Then
                f_cpp = (mTRABAJADOR.SueldoIntegrado - smimss_limit2) * (PERIODO.Dias - n_incap) * (p_cpp / 100)
            Else
                f_cpp = 0
            End If
            ' f_pdp and f_crpp, like f_cfp and f_cpp, subtract only incapacity days. The risk,
            ' guard, IV and CV parts below subtract both incapacity and absences.
            Dim f_pdp As Double = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - n_incap) * (p_pdp / 100)
            Dim f_crpp As Double = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - n_incap) * (p_crpp / 100)
            Dim f_rt As Double = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (n_incap + n_faltas)) * (riesgo / 100)
            Dim f_ivp As Double
            ' At or above 25 minimum wages, the salary base is replaced by salmin times p_ivst.
            If mTRABAJADOR.SueldoIntegrado >= smimss_limit Then
                f_ivp = salmin * p_ivst * (PERIODO.Dias - (n_incap + n_faltas)) * (p_ivp / 100)
            Else
                f_ivp = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (n_incap + n_faltas)) * (p_ivp / 100)
            End If
            Dim f_guard As Double = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (n_incap + n_faltas)) * (p_guard / 100)

            If mTRABAJADOR.SueldoIntegrado >= smimss_limit Then
                f_impm = salmin * p_ivst * (PERIODO.Dias - (n_incap + n_faltas)) * (cvp / 100)
                f_impd = salmin * p_ivst * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * (apinf / 100)
            Else
                f_impm = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (n_incap + n_faltas)) * (cvp / 100)
                f_impd = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * (apinf / 100)
            End If
            ' A part goes negative when incapacity plus absences exceed the period days. Each
            ' summed part is clipped to 0.
            f_guard = IIf(f_guard <= 0, 0, f_guard)
            f_ivp = IIf(f_ivp <= 0, 0, f_ivp)
            f_cfp = IIf(f_cfp <= 0, 0, f_cfp)
            f_cpp = IIf(f_cpp <= 0, 0, f_cpp)
            f_pdp = IIf(f_pdp <= 0, 0, f_pdp)
            f_crpp = IIf(f_crpp <= 0, 0, f_crpp)
            f_rt = IIf(f_rt <= 0, 0, f_rt)
            f_impm = IIf(f_impm <= 0, 0, f_impm)
            ' PROIV and PROCV expose the IV and CV parts separately. PIMSP is the sum of all eight
            ' clipped parts.
            CONCEPTOS("PROIV").Total = f_ivp
            CONCEPTOS("PROCV").Total = f_impm
            CONCEPTOS("PIMSP").Total = f_cfp + f_cpp + f_pdp + f_crpp + f_rt + f_ivp + f_guard + f_impm
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PINFP is 5% of the integrated salary over the period days less absences. Example: 400 × (15
    ''' − 1) × 0.05 = 280, and a negative result is clipped to 0.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim faltas As Integer = CONCEPTOS("DAUS").Total
            CONCEPTOS("PINFP").Total = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias - faltas) * 0.05
            CONCEPTOS("PINFP").Total = IIf(CONCEPTOS("PINFP").Total <= 0, 0, CONCEPTOS("PINFP").Total)
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the aguinaldo days for the worker's type and seniority and prorates them over 365 days
    ''' of paid days at the daily salary. With no matching row, the provision is 0. Example: 15
    ''' days, 15 paid days and a daily salary of 300 give about 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Seniority counts full years worked, plus 1. A hire in December with a period
            ' ending the next January gives 0 + 1 = 1.
            Dim val As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dias_aguinaldo As Integer
            Dim prov_aguinaldo As Double
            ' antiguedad is compared as a quoted string, so the seniority must match the stored
            ' text exactly.
            Dim drsD() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & val & "'")
            If drsD.Length > 0 Then
                Dim drd As DataRow = drsD(0)
                dias_aguinaldo = drd("dias_aguinaldo")
                prov_aguinaldo = (dias_aguinaldo / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PROAG").Total = prov_aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same lookup and formula as c_PROAG, but writes AGUI, so both concepts hold the same
    ''' amount when both run.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim val As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dias_aguinaldo As Integer
            Dim prov_aguinaldo As Double
            Dim drsD() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & val & "'")
            If drsD.Length > 0 Then
                Dim drd As DataRow = drsD(0)
                dias_aguinaldo = drd("dias_aguinaldo")
                prov_aguinaldo = (dias_aguinaldo / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario

            End If
            CONCEPTOS("AGUI").Total = prov_aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same seniority lookup but reads dias_vacaciones. Example: 12 days, 15 paid days and
    ''' a daily salary of 300 give 12/365 × 15 × 300 ≈ 147.95. With no matching row, PVAC is set to
    ''' 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim val As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dias_vacaciones As Integer
            Dim prov_vacaciones As Double
            Dim drsD() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & val & "'")
            If drsD.Length > 0 Then
                Dim drd As DataRow = drsD(0)
                dias_vacaciones = drd("dias_vacaciones")
                prov_vacaciones = (dias_vacaciones / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PVAC").Total = prov_vacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
