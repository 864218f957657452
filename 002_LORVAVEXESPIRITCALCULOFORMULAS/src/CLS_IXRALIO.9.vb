' Payroll formula routines that fill totals in a shared collection of concepts keyed by short
' codes. They cover day counts, an exempt/taxable split for concept 49, and employer provisions
' computed from rate tables and entitlement days. Each routine takes the worker, the period and
' the concept collection and writes one or more concept totals. It shows any exception in a
' message box and returns Nothing, so a failed step leaves unwritten totals as they were and the
' caller carries on. The routines read one another's results through the collection: DVIG reads
' DVAC and DDESC, the seventh-day step rescales absence day totals and rewrites DAUS, and the
' provisions read DAUS and DINCAP, so those producers must run first for readers to see current
' values.
#Region "Option"
Option Explicit On
Option Strict Off
#End Region
Imports System.Windows.Forms
Imports Minetra
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

#Region "Percepcones"


    ''' <summary>
    ''' Sums the configured concepts into 49 and caps its exempt part at minimum wage times the paid
    ''' days (DNOM plus DPEND). The exempt part goes to EX49 and EXEN, and the remainder goes to
    ''' PGR1. For example, a minimum wage of 100 over 15 days gives a cap of 1500; a 49 total of
    ''' 1800 yields EX49 1500, Gravado 300, EXEN +1500 and PGR1 +300.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdias As Integer
            Dim msa As Double
            Dim concepto_prevision As Object
            Dim exento_prevision_social As Double
            Dim mtotal As Double
            ' CInt rounds to the nearest even integer on halves, so 14.5 paid days count as 14 and
            ' 15.5 as 16.
            mdias = CInt(CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total)
            msa = CDbl(GetSalarioMinimo_(TRABAJADOR, PERIODO))
            mtotal = msa * mdias

            ' Truncation drops cents toward zero, so a cap of 1499.99 becomes 1499.
            mtotal = CDbl(Decimal.Truncate(mtotal))

            ' Each listed concept is added on top of whatever 49 already holds; the total is not
            ' reset first, so running this again adds the same amounts a second time. Items are
            ' looked up late-bound with the Object key.
            For Each concepto_prevision In gPARAMS02.ConceptosPrevisionSocial
                CONCEPTOS("49").Total += CONCEPTOS.Item(concepto_prevision).Total
            Next

            ' This is the smaller of the accumulated total and the cap; a total exactly equal to
            ' the cap is fully exempt.
            exento_prevision_social = IIf(CONCEPTOS.Item("49").Total <= mtotal, CONCEPTOS.Item("49").Total, mtotal)
            CONCEPTOS.Item("EX49").Total = exento_prevision_social
            ' EXEN and PGR1 are accumulated with += rather than assigned, so they collect
            ' contributions from other concepts as well.
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX49").Total
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("49").Total - CONCEPTOS.Item("EX49").Total
            CONCEPTOS.Item("49").Exento = exento_prevision_social
            CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

        Return Nothing
    End Function

#End Region

#Region "Dias"

    ''' <summary>
    ''' Sets the DVAC total from a captured value or the worker's vacation days; the annual, balance
    ''' and overtime collections are not read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'c_DIAS_DIAS_VACACIONES_
        Dim k As Integer = 0
        Try


            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mdvac As Integer

            If CONCEPTOS("DVAC").Capturado Then
                ' If the value was captured as 0, Total is left as it was, unlike DAUS and DINCAP,
                ' where a captured 0 is written.
                If CONCEPTOS("DVAC").Cap1 <> 0 Then
                    CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                End If
            Else
                mdvac = TRABAJADOR.DiasVacaciones
                ' When the worker has zero or negative vacation days, Total keeps its earlier
                ' value instead of being set to 0.
                If mdvac > 0 Then
                    CONCEPTOS("DVAC").Total = mdvac
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Computes DVIG as the worker's worked days minus vacation, DIASC, rest and DPXP days. It
    ''' depends on c_DIAS_DiasVacaciones and c_DDESC_DiasDescanso having filled DVAC and DDESC
    ''' first.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_DVIG_DIAS_TRABAJADOR_
        Dim DiasNoVigencia As Double = 0
        Dim DiasNoVigenciaAntes As Double = 0
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured DVIG wins outright, including a captured 0, and the function exits before
            ' the clamp below.
            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
                Exit Function
            Else
                ' For example, 7 worked days with DVAC 3 and DDESC 1 (DIASC and DPXP 0) give DVIG
                ' 3.
                DiasNoVigencia = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DDESC").Total + CONCEPTOS("DPXP").Total
                ' These absence-type day totals only drive the payroll-type rules below; they are
                ' not subtracted from DVIG.
                DiasNoVigenciaAntes = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - DiasNoVigencia

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And CONCEPTOS("DVIG").Total > 6 And Not PERIODO.IsAnioFin Then
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Type "1" payrolls with 6 or more such days outside the year-end period keep
                    ' DVIG unchanged. Any other case falls through to the type "2" test.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasNoVigenciaAntes >= 6 And Not PERIODO.IsAnioFin Then
                    Else
                        ' For a type "2" payroll with, say, 16 absence days, DVIG is forced to 15
                        ' regardless of the subtraction above.
                        If TRABAJADOR.ClaveTipoNomina.Trim = "2" And DiasNoVigenciaAntes >= 15 Then
                            CONCEPTOS("DVIG").Total = 15
                        Else

                        End If

                    End If
                End If

                ' The clamp keeps DVIG at or above 0 when the deducted days exceed the worked
                ' days, for example 5 worked days with 7 deducted.
                If CONCEPTOS("DVIG").Total < 0 Then
                    CONCEPTOS("DVIG").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the SEPD pair from DNOM and DVIG and, when vigencia is not paid and DAUS is under 7,
    ''' scales each absence-type day total and rebuilds DAUS from them. DVIG and the provisions read
    ''' these totals, so the order in which this step runs decides whether they see scaled values.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_SEPD_SeptimoDia

        Dim SeptimoDia As Object
        Dim D As Integer = 0

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                SeptimoDia = CONCEPTOS("DNOM").Total / 6
            Else
                SeptimoDia = CONCEPTOS("DVIG").Total / 6
            End If
            ' Cap1 keeps the days-paid base and Total keeps the valid-days base, both at one
            ' seventh-day unit per 6 days; for example, DVIG 12 gives SEPD 2.
            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6

            ' Para el pago de vigencia, si se tiene 7 dias de suspension, anteriormente se colocaba
            ' todo el dia como descanso, ahora se aplica la siguente logica:
            ' Se aumenta un 16.66% en cada uno de los dias de suspension.
            If gPARAMS02.PagoVigencia = "NO" And CONCEPTOS("DAUS").Total < 7 Then

                ' Each day total of at least 1 is multiplied by 1.1666, so 3 days become 3.4998.
                ' Any total below 1, including 0.5, becomes 0. The scaling works on the stored
                ' values, so a second run compounds it.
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
                ' DAUS is rebuilt from the scaled totals plus the unscaled DINCAP; DIASC, DDESC
                ' and DIASX are scaled but left out of the sum. For example, DIASF 2 and DINCAP 1
                ' give 2.3332 + 1 = 3.3332, and this branch does not cap the result at 7.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + _
                                          CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + _
                                          CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + _
                                          CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                ' Dejar 7 días de ausentismos cuando se complete la semana.
            ElseIf CONCEPTOS("DAUS").Total >= 7 Then
                ' Reached when absences already reach 7. DAUS is
                ' then set to exactly 7, so 9 also becomes 7, and no day total is scaled.
                CONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets DAUS from the captured value when it is nonzero or marked as captured, otherwise from
    ''' the worker's absence days.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'c_DAUS_DIAS_AUSENTISMO_
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Or evaluates both sides, and a capture marked with Cap1 0 sets DAUS to 0 instead of
            ' falling back to the worker's figure.
            If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado = True Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date falls within the period, both ends
    ''' inclusive, and stores the count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim total_ausentismos_permiso_especial As Integer
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtperiodoausentismos As DataTable
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CUERPO As String
            Dim rAusentismos() As DataRow

            dtperiodoausentismos = TRABAJADOR.GetAusentismos


            If Not dtperiodoausentismos Is Nothing Then
                ' DataTable filter expressions take dates inside # delimiters in month/day/year
                ' order, which is why the period bounds are formatted that way.
                CUERPO = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                rAusentismos = dtperiodoausentismos.Select(CUERPO)
                ' The result is the number of matching rows, not the sum of any duration column.
                total_ausentismos_permiso_especial = rAusentismos.Length
            End If

            ' With no absence table, the count stays at its default of 0 and DPE is set to 0. If
            ' the filter throws, DPE is not written.
            CONCEPTOS("DPE").Total = total_ausentismos_permiso_especial
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Copies the worker's rest days into DDESC directly; no captured value is consulted.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            CONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same rule as DAUS: a nonzero or flagged capture wins, even when its value is 0, otherwise
    ''' the worker's incapacity days are used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'c_DINCAP_DIAS_INCAPACIDAD_
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado = True Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Rates come from the newest factor row dated no later than the period start, as percentages,
    ''' hence the division by 100, and with no such row every rate is 0. A null retiro, cvp or
    ''' APINF reads as 0, but a null in the other columns throws and nothing is stored.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_PIMSP_PROVISION_IMSS_
        Try


            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rFactores() As DataRow
            Dim cfp As Double
            Dim cpp As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim ivp As Double
            Dim guard As Double
            Dim cvp As Double
            Dim retiro As Double
            Dim pimssp As Double, prov_enf_mat_pat As Double
            Dim prov_guard_pat As Double, prov_inv_env_pat As Double
            Dim prov_ret_pat As Double, prov_vj_pat As Double
            Dim prov_esi_pens As Double, prov_esi_pens_ant As Double
            Dim dias_ausentismo As Integer, total_incapacidades As Integer
            Dim tl As Double, ipr As Double
            Dim salario_minimo As Double
            Dim tope_rt As Double
            Dim salario_minimo3 As Double
            Dim rEmpresa() As DataRow
            Dim prov_riesgo_trabajo_pat As Double
            Dim iv_salario_minimo_mestro As Double
            Dim prov_inv_vida_pat As Double

            ' The caps derive from the minimum wage: 25 times it marks the salary level where the
            ' bases switch, and 3 times it is the threshold for the surplus component.
            salario_minimo = gPARAMS02.SalarioMinimoDf
            tope_rt = salario_minimo * 25
            salario_minimo3 = salario_minimo * 3

            rFactores = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If rFactores.Length > 0 Then
                With rFactores(0)
                    cfp = .Item("cfp")
                    cpp = .Item("cpp")
                    pdp = .Item("pdp")
                    crpp = .Item("crpp")
                    ivp = .Item("ivp")
                    guard = .Item("guard")
                    iv_salario_minimo_mestro = .Item("ivst")
                    retiro = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                    cvp = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                    pimssp = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)
                End With
            End If

            ' CInt rounds halves to even, so a DAUS of 3.3332 left by the seventh-day scaling
            ' counts as 3 here and 2.5 counts as 2.
            dias_ausentismo = CInt(CONCEPTOS("DAUS").Total)
            total_incapacidades = CInt(CONCEPTOS("DINCAP").Total)

            ' The work-risk rate comes from the first registry row matching the worker key and is
            ' treated as a percentage; with no row, the rate is 0, so that provision is 0.
            rEmpresa = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rEmpresa.Length > 0 Then
                With rEmpresa(0)
                    prov_riesgo_trabajo_pat = .Item("RIESGO_TRABAJO")
                End With
            Else
                prov_riesgo_trabajo_pat = 0
            End If


            '1. PROVISION DE IMSS DE ENFERMEDAD MATERNIDAD PATRONAL PIMSSP 
            prov_enf_mat_pat = salario_minimo * (PERIODO.Dias - total_incapacidades) * (cfp / 100)

            '2. PROVISION DE IMSS POR CUOTA FIJA PATRONAL PROVAP 
            If mTRABAJADOR.SueldoIntegrado > salario_minimo3 Then
                ' Only the part of the integrated salary above three minimum wages is charged. For
                ' example, with SDI 450 and a minimum of 100, 150 × (days − incapacity) × cpp% is
                ' charged, and at or below 300 it is 0.
                prov_esi_pens = (mTRABAJADOR.SueldoIntegrado - salario_minimo3) * (PERIODO.Dias - total_incapacidades) * (cpp / 100)
            Else
                prov_esi_pens = 0
            End If

            '3. PROVISION DE IMSS DE ES PRO PENSION PIMSSP 
            prov_esi_pens_ant = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - total_incapacidades) * (pdp / 100)

            '4.PROVISION DE RETIRO PATRONAL PPRETP 
            prov_ret_pat = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - total_incapacidades) * (crpp / 100)

            '6.PROVISION RIESGO DE TRABAJO PATRONAL 
            tl = prov_riesgo_trabajo_pat
            ' From here on, the base days exclude both incapacity and absence days. Earlier
            ' components subtract only incapacity days.
            prov_riesgo_trabajo_pat = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (total_incapacidades + dias_ausentismo)) * (tl / 100)

            '7. PROVISION DE IMSS DE INV Y VIDA PATRONAL PIVP 
            If mTRABAJADOR.SueldoIntegrado >= tope_rt Then
                ' At or above 25 minimum wages, the base becomes minimum wage times the ivst
                ' factor instead of the integrated salary. The same switch applies to the cvp
                ' component below.
                prov_inv_vida_pat = salario_minimo * iv_salario_minimo_mestro * (PERIODO.Dias - (total_incapacidades + dias_ausentismo)) * (ivp / 100)
            Else
                prov_inv_vida_pat = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (total_incapacidades + dias_ausentismo)) * (ivp / 100)
            End If

            '8. PROVISION DE IMSS POR GUARDERIA PATRONAL PGP 
            prov_guard_pat = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (total_incapacidades + dias_ausentismo)) * (guard / 100)


            '10. PROVISION DE COMISION POR LA VIVIENDA ( INFONAVIT ) PC5P 
            If mTRABAJADOR.SueldoIntegrado >= tope_rt Then
                ' The APINF-based amount in this branch and the one below is computed but is not
                ' stored in any concept or added to PIMSP.
                prov_inv_env_pat = salario_minimo * iv_salario_minimo_mestro * (PERIODO.Dias - (total_incapacidades + dias_ausentismo)) * (cvp / 100)
                prov_vj_pat = salario_minimo * iv_salario_minimo_mestro * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * (pimssp / 100)
            Else
                prov_inv_env_pat = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (total_incapacidades + dias_ausentismo)) * (cvp / 100)
                prov_vj_pat = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * (pimssp / 100)
            End If

            ' Each component is floored at 0, which matters when incapacity plus absence days
            ' exceed the period days and would make the day factor negative.
            prov_ret_pat = IIf(prov_ret_pat <= 0, 0, prov_ret_pat)
            prov_inv_env_pat = IIf(prov_inv_env_pat <= 0, 0, prov_inv_env_pat)
            prov_enf_mat_pat = IIf(prov_enf_mat_pat <= 0, 0, prov_enf_mat_pat)
            prov_esi_pens = IIf(prov_esi_pens <= 0, 0, prov_esi_pens)
            prov_esi_pens_ant = IIf(prov_esi_pens_ant <= 0, 0, prov_esi_pens_ant)
            prov_inv_vida_pat = IIf(prov_inv_vida_pat <= 0, 0, prov_inv_vida_pat)
            prov_riesgo_trabajo_pat = IIf(prov_riesgo_trabajo_pat <= 0, 0, prov_riesgo_trabajo_pat)
            prov_guard_pat = IIf(prov_guard_pat <= 0, 0, prov_guard_pat)

            '5. PROVISION DE IMSS DE INVALIDEZ Y VIDA PIVP
            '9. PROVISION DE IMSS DE INVALIDEZ Y VIDA PIVP
            CONCEPTOS("PROIV").Total = prov_inv_vida_pat
            CONCEPTOS("PROCV").Total = prov_inv_env_pat
            ' PIMSP is the sum of the eight floored components. PROIV and PROCV also expose two of
            ' them separately, so their values are included in PIMSP as well.
            CONCEPTOS("PIMSP").Total = prov_enf_mat_pat + prov_esi_pens + prov_esi_pens_ant + _
                                       prov_ret_pat + prov_riesgo_trabajo_pat + prov_inv_vida_pat + _
                                           prov_guard_pat + prov_inv_env_pat

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Provisions 5% of the integrated salary over the period days minus absence days, floored at
    ''' 0.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_PINFP_PROVISION_INFONAVIT_
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dias_ausentismo As Integer

            dias_ausentismo = CInt(CONCEPTOS("DAUS").Total)
            ' Only DAUS, rounded by CInt, is subtracted here; incapacity days are not. For
            ' example, SDI 400, 15 days and DAUS 2 give 400 × 13 × 0.05 = 260.
            CONCEPTOS("PINFP").Total = TRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_ausentismo) * 0.05
            CONCEPTOS("PINFP").Total = IIf(CONCEPTOS("PINFP").Total <= 0, 0, CONCEPTOS("PINFP").Total)

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Provisions year-end bonus days, in proportion to the paid days, at the daily salary, and
    ''' stores the result in PROAG.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_PROAG_PROVISION_AGUINALDO_()
        Dim antiguedad As Integer
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Completed years of service plus one. Hiring on 31 December with a period ending
            ' 1 January of the next year gives a seniority of 1.
            antiguedad = CInt(MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
            Dim mdias_aguinaldo As Integer
            Dim mcalcagui As Double
            Dim rIntegracion() As DataRow
            ' The seniority number is compared as a quoted string against the antiguedad column,
            ' together with the worker type as CLAVE_FACTOR; only the first matching row is used.
            rIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rIntegracion.Length > 0 Then
                mdias_aguinaldo = CInt(rIntegracion(0)("dias_aguinaldo"))
                ' VB's / gives a Double, so the day ratio is not truncated. For example, 15 bonus
                ' days, 15 paid days and a daily salary of 365 give 15/365 × 15 × 365 = 225.
                mcalcagui = mdias_aguinaldo / 365 * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' Without a matching row, for example a seniority beyond the table, mcalcagui stays 0
            ' and overwrites any earlier PROAG.
            CONCEPTOS("PROAG").Total = mcalcagui

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the same seniority lookup and formula as c_PROAG_PROVISION_AGUINALDO_ but writes AGUI,
    ''' so the two stay equal for the same inputs.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_AGUI_PROVISION_AGUINALDO_()
        Dim mantiguedad As Integer
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mantiguedad = CInt(MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
            Dim mdias_aguinaldo As Integer
            Dim mcalcagui As Double
            Dim rIntegracion() As DataRow
            rIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mantiguedad & "'")
            If rIntegracion.Length > 0 Then
                mdias_aguinaldo = CInt(rIntegracion(0)("dias_aguinaldo"))
                mcalcagui = mdias_aguinaldo / 365 * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' As with PROAG, a missing table row writes 0 here.
            CONCEPTOS("AGUI").Total = mcalcagui

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Provisions vacation entitlement days from the same seniority row, in proportion to the paid
    ''' days, at the daily salary. A missing row writes 0 to PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_PVAC_PROVISION_VACACIONES_()
        Dim mantiguedad As Integer
        Try


            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mantiguedad = CInt(MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
            Dim mdias_vacaciones As Integer
            Dim mcalcvaca As Double
            Dim rIntegracion() As DataRow
            rIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mantiguedad & "'")
            If rIntegracion.Length > 0 Then
                mdias_vacaciones = CInt(rIntegracion(0)("dias_vacaciones"))
                ' For example, 12 vacation days, 15 paid days and a daily salary of 200 give
                ' 12/365 × 15 × 200 ≈ 98.63.
                mcalcvaca = mdias_vacaciones / 365 * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PVAC").Total = mcalcvaca

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
#End Region



End Class
