' Computes payroll concepts for one worker in one period: day counts, the exempt and taxed split
' of concept 49, and employer provisions. Every method reads and writes entries of the shared
' concept collection by key, so call order matters. DVAC, DPXP and DINCAP must be set before DVIG.
' DVIG, DVAC, DPEND, DAUS and DINCAP must be set before concept 49 and the provisions. Inputs come
' from the worker and period objects, the global gPARAMS02 parameters and module-level DataTables
' in MOD_TABLAS. Each method catches every exception, shows it in a message box and does not
' rethrow, so any concept it has already changed keeps its new value; no method assigns a return
' value.
Imports System.Windows.Forms

Partial Public Class CLS_GARREZO : Implements I_FORMULARIO

    ' 49 PREVISION SOCIAL
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPeri As CLS_PERIODO = mPERIODO
        Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            ' The cap covers the days counted as paid: worked (DVIG), vacation (DVAC) and DPEND.
            Dim dias As Integer = mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total
            ' IIf evaluates both parameters. The UMA_Diario value is chosen only when AplicaUma is
            ' exactly "SI"; any other value selects SalarioMinimoDf.
            Dim UMA As Double = IIf(mCONC("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mp As Double = UMA * dias
            ' The cap is truncated toward zero. For example, a daily base of 100.5 over 15 days
            ' gives 1507.5, which becomes 1507.
            mp = Decimal.Truncate(mp)
            Dim cc
            Dim cx As String
            Dim ito As Double
            cx = gPARAMS02.ConceptosPrevisionSocial
            ' Each comma-separated entry of ConceptosPrevisionSocial is used whole as one concept key.
            For Each cc In cx.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                ' Each listed concept's Total is added to the Total that 49 already holds rather
                ' than replacing it. Keys are trimmed before lookup.
                mCONC("49").Total += mCONC.Item(CStr(cc).Trim).Total
            Next
            ' The exempt amount is the smaller of the total and the cap. With a cap of 1507 and a
            ' total of 2000, 1507 is exempt and 493 is taxed. With a total of 1000, all 1000 is
            ' exempt.
            ito = IIf(mCONC("49").Total <= mp, mCONC("49").Total, mp)
            mCONC("EX49").Total = ito
            ' EXEN and PGR1 are added to, not overwritten, so amounts that other concepts placed
            ' there are kept.
            mCONC("EXEN").Total += mCONC("EX49").Total
            mCONC("PGR1").Total += mCONC("49").Total - mCONC("EX49").Total
            mCONC("49").Exento = ito
            mCONC("49").Gravado = mCONC("49").Total - mCONC("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    '========================================= CONCEPTOS DE TIEMPO ================================================
    '01 Dias de vacaciones    
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim i As Integer = 0
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured value overrides only when Cap1 is nonzero. A captured zero, or a computed
            ' DiasVacaciones of zero or less, leaves DVAC's existing Total untouched.
            If mCONC("DVAC").Capturado = True Then
                If mCONC("DVAC").Cap1 <> 0 Then
                    mCONC("DVAC").Total = mCONC("DVAC").Cap1
                End If
            Else
                Dim DiasV As Integer = mTRAB.DiasVacaciones
                If DiasV > 0 Then
                    mCONC("DVAC").Total = DiasV
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    '02 Dias de Permiso por paternidad
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim i As Integer = 0
            Dim filtro As String
            Dim DRs() As DataRow

            ' When captured, Cap1 is copied even if it is zero. Otherwise the days are counted
            ' from the absence table.
            If mCONC("DPXP").Capturado = True Then
                mCONC("DPXP").Total = mCONC("DPXP").Cap1
            Else
                Dim fi, ff As Date
                ' Only the exact value "A" selects the period's cut-off dates. Any other value
                ' uses the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fi = mPERI.FechaCorteInicial
                    ff = mPERI.FechaCorteFinal
                Else
                    fi = mPERI.FechaInicial
                    ff = mPERI.FechaFinal
                End If
                ' A last movement date inside the window moves the window's start up to it. For a
                ' window of the 1st to the 15th with a movement on the 10th, only the 10th to the
                ' 15th is searched.
                If mTRAB.FechaUltimoMov >= fi And mTRAB.FechaUltimoMov <= ff Then
                    fi = mTRAB.FechaUltimoMov
                End If
                ' Only rows for this worker with tipo 'PP' match, and each matching row counts as
                ' one day. The dates are written as dd/MM/yyyy text inside quotes.
                filtro = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='PP')"
                DRs = MOD_TABLAS.gdtAUSENTISMOSc.Select(filtro)
                i = CInt(DRs.Length)
                ' The count is stored in Cap1 as well as in Total.
                mCONC("DPXP").Cap1 = i
                mCONC("DPXP").Total = i
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    '03 Dias trabajados
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim i As Integer = 0
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A nonzero Cap1 is used even when the concept is not flagged as captured. Otherwise
            ' worked days are DiasTrabajados minus vacation, paternity and incapacity days. For
            ' example, 15 − (3 + 0 + 2) = 10.
            If mCONC("DVIG").Cap1 <> 0 Or mCONC("DVIG").Capturado = True Then
                mCONC("DVIG").Total = mCONC("DVIG").Cap1
            Else
                mCONC("DVIG").Total = mTRAB.DiasTrabajados - (mCONC("DVAC").Total + mCONC("DPXP").Total + mCONC("DINCAP").Total)
            End If
            ' The clamp also applies to captured values. For example, 5 − (6 + 0 + 0) = −1 becomes
            ' 0.
            If mCONC("DVIG").Total < 0 Then mCONC("DVIG").Total = 0
        Catch ex As Exception
            ' mTRAB is declared outside the Try so this handler can include the worker's key in
            ' the message.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '04 Dias de Ausentismo
    Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same rule as DVIG: a nonzero Cap1 or the captured flag wins. Otherwise the worker's
            ' DiasAusentismo is used.
            If mCONC("DAUS").Cap1 <> 0 Or mCONC("DAUS").Capturado = True Then
                mCONC("DAUS").Total = mCONC("DAUS").Cap1
            Else
                mCONC("DAUS").Total = mTRAB.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    '05 Dias Permiso especial
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim dt As DataTable, i As Integer, DRs() As DataRow, filtro As String
            ' Unlike DPXP and DINCAP, this uses the worker's own absence table and the period
            ' dates only, with no cut-off choice, movement-date adjustment or captured override.
            dt = mTRAB.GetAusentismos()
            If dt IsNot Nothing Then
                ' The dates are written as #MM/dd/yyyy# literals, the date syntax of DataTable
                ' filter expressions. Each 'PE' row counts as one day.
                filtro = "(fecha_ausentismo>=#" & Format(mPERI.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERI.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                DRs = dt.Select(filtro)
                i = DRs.Length
            End If
            ' If GetAusentismos returns Nothing, i keeps its default of 0, so DPE is set to 0.
            mCONC("DPE").Total = i
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    '06 Dias de descanso
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS _
                                     As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS _
                                     As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Rest days are copied straight from the worker, with no captured override.
            mCONC("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    '07 Dias de Incapacidad
    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim i As Integer = 0
            Dim filtro As String
            Dim DRs() As DataRow
            If mCONC("DINCAP").Capturado = True Then
                mCONC("DINCAP").Total = mCONC("DINCAP").Cap1
            Else
                Dim fi, ff As Date

                ' Same logic as DPXP, except that the parameter is trimmed and the rows come from
                ' the incapacity table with tipo 'I'.
                If gPARAMS02.TipoCorteIncapacidades.Trim = "A" Then
                    fi = mPERI.FechaCorteInicial
                    ff = mPERI.FechaCorteFinal
                Else
                    fi = mPERI.FechaInicial
                    ff = mPERI.FechaFinal
                End If
                If mTRAB.FechaUltimoMov >= fi And mTRAB.FechaUltimoMov <= ff Then
                    fi = mTRAB.FechaUltimoMov
                End If
                filtro = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I')"

                DRs = MOD_TABLAS.gdtINCAPACIDADES.Select(filtro)
                i = CInt(DRs.Length)
                ' For payroll type "1", the count is capped at 6 before it is stored. For example,
                ' 9 matching rows become 6.
                If mTRAB.ClaveTipoNomina.Trim = "1" And i > 6 Then
                    i = 6
                End If
                mCONC("DINCAP").Cap1 = i
                mCONC("DINCAP").Total = i
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    '09 Provision de Seguro social
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim dr As DataRow
            Dim ditrab As Integer, ditrabInc As Integer
            ' Both thresholds scale with the selected daily base: 25 times it for the upper limit
            ' and 3 times it for the excess limit.
            Dim UMA As Double = IIf(mCONC("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim PIMSS_uFO As Double = UMA * 25
            Dim PIMSS_uEM As Double = UMA * 3
            ' The most recent rate row dated no later than the period's start date is used. If
            ' there is no row, every rate stays 0.
            Dim DRs() As DataRow = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERI.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            Dim cfp As Double
            Dim cpp As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim rpt As Double
            Dim ivp As Double
            Dim guard As Double
            Dim ivst As Double
            Dim apinf As Double
            Dim retiro As Double
            Dim cvp As Double
            ' cfp through ivst are read directly. retiro, cvp and APINF fall back to 0 when the
            ' column holds DBNull.
            If DRs.Length > 0 Then
                dr = DRs(0)
                cfp = dr("cfp")
                cpp = dr("cpp")
                pdp = dr("pdp")
                crpp = dr("crpp")
                ivp = dr("ivp")
                guard = dr("guard")
                ivst = dr("ivst")
                retiro = IIf(Not IsDBNull(dr("retiro")), dr("retiro"), 0)
                cvp = IIf(Not IsDBNull(dr("cvp")), dr("cvp"), 0)
                apinf = IIf(Not IsDBNull(dr("APINF")), dr("APINF"), 0)
            End If
            ' ditrab holds absence days (DAUS) and ditrabInc holds incapacity days (DINCAP). Both
            ' are converted to Integer.
            ditrab = mCONC("DAUS").Total
            ditrabInc = mCONC("DINCAP").Total
            ' The work-risk rate comes from the first registration row for this worker. With no
            ' row, that component is 0.
            DRs = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If DRs.Length > 0 Then
                dr = DRs(0)
                rpt = dr("RIESGO_TRABAJO")
            Else
                rpt = 0
            End If
            ' The fixed part uses the daily base, not the worker's salary, over the period days
            ' minus incapacity days. For example, a base of 100, 15 days, 2 incapacity days and
            ' cfp 20 give 100 × 13 × 0.20 = 260.
            Dim PIMSP_uFO As Double = UMA * (mPERI.Dias - ditrabInc) * (cfp / 100)
            Dim PIMSP_uEM As Double
            ' Only the part of the integrated salary above 3 times the base is charged. With a
            ' base of 100 and a salary of 400, 100 per day is charged at cpp%.
            If mTRABAJADOR.SueldoIntegrado > PIMSS_uEM Then
                PIMSP_uEM = (mTRABAJADOR.SueldoIntegrado - PIMSS_uEM) * (mPERI.Dias - ditrabInc) * (cpp / 100)
            Else
                PIMSP_uEM = 0
            End If
            Dim PIMSP_pdp As Double = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias - ditrabInc) * (pdp / 100)
            Dim PIMSP_crpp As Double = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias - ditrabInc) * (crpp / 100)
            ' From the risk component onward, absence days are also subtracted from the day count,
            ' not just incapacity days.
            Dim PIMSP_rpt As Double = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias - (ditrabInc + ditrab)) * (rpt / 100)
            Dim PIMSP_IYV As Double
            ' At or above 25 times the base, the salary is replaced by base × ivst. For example,
            ' with a base of 100 and a salary of 3000, which is 2500 or more, 100 × ivst is used
            ' instead.
            If mTRABAJADOR.SueldoIntegrado >= PIMSS_uFO Then
                PIMSP_IYV = UMA * ivst * (mPERI.Dias - (ditrabInc + ditrab)) * (ivp / 100)
            Else
                PIMSP_IYV = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias - (ditrabInc + ditrab)) * (ivp / 100)
            End If
            Dim PIMSP_gparti As Double = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias - (ditrabInc + ditrab)) * (guard / 100)
            Dim PIMSP_PCV As Double
            Dim PIMSP_apinf As Double
            If mTRABAJADOR.SueldoIntegrado >= PIMSS_uFO Then
                PIMSP_PCV = UMA * ivst * (mPERI.Dias - (ditrabInc + ditrab)) * (cvp / 100)
                ' This component counts paid days (DVIG + DVAC + DPEND) instead of the period days
                ' minus absences.
                PIMSP_apinf = UMA * ivst * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * (apinf / 100)
            Else
                PIMSP_PCV = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias - (ditrabInc + ditrab)) * (cvp / 100)
                PIMSP_apinf = mTRABAJADOR.SueldoIntegrado * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * (apinf / 100)
            End If
            ' PROIV and PROCV are also stored on their own. PIMSP is the sum of the eight
            ' components listed on the next line.
            mCONC("PROIV").Total = PIMSP_IYV
            mCONC("PROCV").Total = PIMSP_PCV
            mCONC("PIMSP").Total = (PIMSP_uFO + PIMSP_uEM + PIMSP_pdp + PIMSP_crpp + PIMSP_rpt + PIMSP_IYV + PIMSP_gparti + PIMSP_PCV)
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    '12 Provision para Infonavit
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ditrab As Integer = mCONC("DAUS").Total
            ' 5% of the integrated salary over the period days minus absence days; incapacity days
            ' are not subtracted. For example, 500 × (15 − 1) × 0.05 = 350.
            mCONC("PINFP").Total = mTRAB.SueldoIntegrado * (mPERIODO.Dias - ditrab) * (5 / 100)
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    '13 PROVISION AGUINALDO 
    Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DRs() As DataRow, antg As Integer, dias As Double
            ' Seniority counts full anniversaries, not calendar-year boundaries. Someone hired in
            ' December still gets antg 1 in the next January.
            antg = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The row is matched by worker type and seniority. Seniority is compared as quoted
            ' text. If no row matches, dias stays 0 and PROAG is set to 0.
            DRs = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antg & "'")
            Dim dia_aguinaldo As Integer
            If DRs.Length > 0 Then
                dia_aguinaldo = DRs(0)("dias_aguinaldo")
                ' Annual bonus days are prorated over paid days at the daily salary. For example,
                ' 15 bonus days, 15 paid days and a salary of 300 give 15 / 365 × 15 × 300 ≈
                ' 184.93.
                dias = (dia_aguinaldo / 365) * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCONC("PROAG").Total = dias
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    '14 AGUINALDO()
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DRs() As DataRow, antg As Integer, dias As Double
            ' Same lookup and formula as PROAG, but the result is written to AGUI.
            antg = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            DRs = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antg & "'")
            Dim dia_aguinaldo As Integer
            If DRs.Length > 0 Then
                dia_aguinaldo = DRs(0)("dias_aguinaldo")
                dias = (dia_aguinaldo / 365) * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCONC("AGUI").Total = dias
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    '16 PVAC -     PROVISION VACACIONES
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DRs() As DataRow, antg As Integer, dias As Double
            antg = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            DRs = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antg & "'")
            Dim dia_vacaciones As Integer
            If DRs.Length > 0 Then
                ' Same proration as PROAG, but it uses dias_vacaciones. With no matching row, PVAC
                ' is set to 0.
                dia_vacaciones = DRs(0)("dias_vacaciones")
                dias = (dia_vacaciones / 365) * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCONC("PVAC").Total = dias
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    '17 PROPV -    PROVISION PRIMA DE VACACIONES
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DRs() As DataRow, antg As Integer, dias As Double
            antg = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            DRs = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antg & "'")
            Dim dia_vacaciones As Integer
            If DRs.Length > 0 Then
                dia_vacaciones = DRs(0)("dias_vacaciones")
                Dim prima As Double = DRs(0)("porcentaje_prima")
                ' The vacation proration is multiplied by porcentaje_prima percent. For example,
                ' 12 vacation days, 15 paid days, a salary of 300 and a 25% premium give about
                ' 36.99.
                dias = (dia_vacaciones / 365) * (mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("DPEND").Total) * mTRABAJADOR.SueldoDiario * (prima / 100)
            End If
            mCONC("PROPV").Total = dias
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    '18 PROVISION SAR
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DRs() As DataRow, i As Integer
            Dim ditrab As Integer, porcsar As Double, mprov As Double
            ditrab = mCONC("DAUS").Total
            ' 2% of the integrated salary over the period days minus absence days. For example,
            ' 500 × (15 − 1) × 0.02 = 140.
            mprov = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - ditrab) * (2 / 100)
            mCONC("SAR").Total = mprov
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

End Class
