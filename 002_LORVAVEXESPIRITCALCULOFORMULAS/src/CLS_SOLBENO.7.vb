' Computes one worker's payroll concepts for one period: vacation, paid and payroll day counts,
' the seventh day, the social-provision and exempt sums, and employer provisions for IMSS,
' INFONAVIT, year-end bonus and vacation. No function assigns a return value; each one reads and
' writes Total and Cap1 on entries of the shared concept collection, looked up by key. Results
' therefore chain through the collection: DVAC feeds DVIG and DNOM, DNOM or DVIG feeds SEPD, and
' DNOM, SEPD and DAUS feed the provisions. Switches in gPARAMS02, mainly PagoVigencia, select the
' formulas, and a concept flagged Capturado mostly keeps its entered Cap1. Each function catches
' its own errors and shows them in a message box, so totals keep whatever was written before the
' failure.
Option Strict Off
Option Explicit On
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONSTANTES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Imports MINETRA
Imports MINETRA.Tablas
Imports MINETRA.Papeleria
Imports MINETRA.Nomina

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim qVacaciones As String
                        Dim dr() As System.Data.DataRow
                        Dim dias As Integer = 0
                        ' A captured entry wins, and the vacation table is not read at all.
                        If mCONCEPTOS("DVAC").Capturado = True Then
                            mCONCEPTOS("DVAC").Total = mCONCEPTOS("DVAC").Cap1
                        Else
                            Dim wFechaI, wFechaF As DateTime
                            ' Type "A" counts within the period's cut-off dates; any other value
                            ' counts within the period's own dates.
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                wFechaI = .FechaCorteInicial
                                wFechaF = .FechaCorteFinal
                            Else
                                wFechaI = .FechaInicial
                                wFechaF = .FechaFinal
                            End If
                            ' When the worker's last movement falls inside the window, counting
                            ' starts there instead; for a window of 01/03 to 15/03 and a movement
                            ' on 10/03, only 10/03 to 15/03 is counted.
                            If mTRABAJADOR.FechaUltimoMov >= wFechaI And mTRABAJADOR.FechaUltimoMov <= wFechaF Then
                                wFechaI = mTRABAJADOR.FechaUltimoMov
                            End If
                            qVacaciones = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(wFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(wFechaF, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                            ' Every matching row adds one day, so the total is the number of "V"
                            ' rows in the window, duplicates included.
                            dr = gdtVACACIONES.Select(qVacaciones)
                            dias = dr.Length
                            mCONCEPTOS("DVAC").Total = dias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message())
        End Try
    End Function
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mtr As CLS_TRABAJADORc
        Dim per As CLS_PERIODO
        Dim cons As CLS_COLLECTION_CONCEPTOS
        Dim dias_vac As Double
        Dim dias_aus As Double

        Try
            mtr = mTRABAJADOR
            per = mPERIODO
            cons = mCONCEPTOS
            With cons
                If .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    ' Vacation-type days from DVAC, DIASC and DPXP are taken off the worker's
                    ' days; the absence sum is only used by the fortnightly rule below.
                    dias_vac = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                    dias_aus = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    ' For example, 15 worked days with DVAC 3, DIASC 0 and DPXP 1 gives 11.
                    .Item("DVIG").Total = mtr.DiasTrabajados - dias_vac
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Without validity pay, a category starting with "Q" with 15 or more
                        ' absence days is set to exactly 15, replacing the subtraction above.
                        If Mid(per.Categoria, 1, 1) = "Q" And dias_aus >= 15 Then
                            .Item("DVIG").Total = 15
                        End If
                    End If
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mtr.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mtr As CLS_TRABAJADORc
        Dim per As CLS_PERIODO
        Dim cons As CLS_COLLECTION_CONCEPTOS
        Dim DiasTRAB As Double
        Dim DiasAUS As Double
        Dim DiasVAC As Double

        DiasAUS = 0
        DiasVAC = 0
        DiasTRAB = 0
        Try
            mtr = mTRABAJADOR
            per = mPERIODO
            cons = mCONCEPTOS
            With cons
                ' A captured DNOM also overwrites DVIG's total, so later formulas that read DVIG
                ' see the same entered days.
                If .Item("DNOM").Capturado = True Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else
                    If .Item("DVIG").Capturado = True Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                    Else
                        ' In this branch DiasVAC and DiasAUS are still 0, so the result is worked
                        ' days minus DVAC plus SEPD; for example, 15 - 2 + 2.5 = 15.5.
                        If gPARAMS02.PagoVigencia = "SI" Then
                            .Item("DNOM").Total = mtr.DiasTrabajados - .Item("DVAC").Total
                            DiasTRAB = .Item("DNOM").Total
                            ' SEPD is read as it stands at this call, while c_SEPD_SeptimoDia
                            ' divides whatever DNOM holds at its own call, so each uses the
                            ' other's last stored value.
                            .Item("DNOM").Total = DiasTRAB - (DiasVAC + DiasAUS) + .Item("SEPD").Total
                        Else
                            DiasTRAB = mtr.DiasTrabajados + .Item("SEPD").Total
                            DiasVAC = .Item("DVAC").Total + .Item("DIASC").Total
                            DiasAUS = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total _
                                + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            ' Worked days plus SEPD minus vacation days, clamped here, before the
                            ' absences are taken off further down.
                            .Item("DNOM").Total = DiasTRAB - DiasVAC
                            If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
                            ' Each absence total is copied into its Cap1, and DAUS then gets the
                            ' sum of the eight absence kinds in both Cap1 and Total.
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                            .Item("DIASM").Cap1 = .Item("DIASM").Total
                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total
                            .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 _
                                + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 _
                                + .Item("DIASS").Cap1

                            .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total _
                                 + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total _
                                 + .Item("DIASS").Total

                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total _
                                + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                            ' For example, 15 worked days, SEPD 2.5, DVAC 2 and 3 absence days
                            ' give 17.5 - 2 - 3 = 12.5.
                            .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                        End If
                    End If
                End If
                ' The final clamp covers every branch, including captured values and the
                ' subtraction of absences after the first clamp.
                If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" + mtr.Clave.Trim + "): " & ex.Message)
        End Try
    End Function
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mtr As CLS_TRABAJADORc
        Dim per As CLS_PERIODO
        Dim cons As CLS_COLLECTION_CONCEPTOS
        Dim c_SEPD As Object
        Dim dias As Integer

        dias = 0
        Try
            mtr = mTRABAJADOR
            per = mPERIODO
            cons = mCONCEPTOS
            With cons
                If .Item("SEPD").Capturado = True Then
                    .Item("SEPD").Total = .Item("SEPD").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' One seventh day is paid per six days counted, from DNOM without validity
                        ' pay or from DVIG with it; for example, DNOM 12 gives 2.
                        c_SEPD = (.Item("DNOM").Total / 6)
                    Else
                        c_SEPD = (.Item("DVIG").Total / 6)
                    End If
                    .Item("SEPD").Cap1 = c_SEPD
                    .Item("SEPD").Total = c_SEPD
                    ' A 7-day period gets no seventh-day amount, whatever the division gave.
                    If per.Dias = 7 Then
                        .Item("SEPD").Cap1 = 0
                        .Item("SEPD").Total = 0
                    End If
                End If
                ' DAUS is rebuilt from the eight absence kinds even when SEPD was captured,
                ' matching the sum c_DNOM_DiasDeNomina writes.
                If gPARAMS02.PagoVigencia = "NO" Then
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total _
                        + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" + mtr.Clave.Trim + "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds up every perception whose key appears in the comma-separated ConceptosPrevisionSocial
    ''' list into concept 49, and copies the result to EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mtr As CLS_TRABAJADORc
        Dim per As CLS_PERIODO
        Dim cons As CLS_COLLECTION_CONCEPTOS
        Dim wCONCEPTO As CLS_CONCEPTO
        Dim w_PREVISION_SOCIAL As String
        Try
            mtr = mTRABAJADOR
            per = mPERIODO
            cons = mCONCEPTOS
            For Each wCONCEPTO In mCONCEPTOS
                w_PREVISION_SOCIAL = "," & wCONCEPTO.Clave.Trim & ","
                ' InStr returns the match position, and And with True (-1) keeps it nonzero, so
                ' this acts as a logical test. Matching is on the whole key between commas, with
                ' the list wrapped in commas and without its blanks.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", w_PREVISION_SOCIAL) And wCONCEPTO.TipoConcepto.Trim = "P" Then
                    ' The 49 total is not reset here, so the sum builds on whatever 49 holds on
                    ' entry.
                    mCONCEPTOS("49").Total += wCONCEPTO.Total
                End If
            Next
            mCONCEPTOS("EX49").Total = mCONCEPTOS("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim wCONCEPTO As CLS_CONCEPTO
        Dim c_EXEN As Double
        Try
            c_EXEN = 0
            For Each wCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (a perception with a nonzero total)
                ' or key "49"; concept 49 adds its exempt part even when it is zero or not a
                ' perception.
                If wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.Total <> 0 Or wCONCEPTO.Clave.Trim = "49" Then
                    c_EXEN += wCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = c_EXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim dmensual_ As Double
        Dim EXDEDUCIBLE_ As Double
        Dim EXNODEDUCIBLE_ As Double
        Try
            With mCONCEPTOS
                ' With a zero factor, EXDED and EXNDE keep their previous totals.
                If Not gPARAMS02.FactorSubcidio = 0 Then
                    dmensual_ = gPARAMS02.FactorSubcidio / 100
                    ' The factor is a percentage of the exempt total; with EXEN 1000 and factor
                    ' 30, 300 is deductible and 700 is not.
                    EXDEDUCIBLE_ = .Item("EXEN").Total * dmensual_
                    EXNODEDUCIBLE_ = .Item("EXEN").Total - EXDEDUCIBLE_
                    .Item("EXDED").Total = EXDEDUCIBLE_
                    .Item("EXNDE").Total = EXNODEDUCIBLE_
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Any exception raised by GENERA_PERCEPCION_GRAVADA_ is shown under this function's
            ' name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim per As CLS_PERIODO
        Dim cons As CLS_COLLECTION_CONCEPTOS
        Dim mtr As CLS_TRABAJADORc
        Dim dr() As System.Data.DataRow
        Dim x_Porcimss As System.Data.DataRow
        Dim uma, sm, smGDF As Double
        Dim pimssemp_, pimssobre_, cfp_, crpp_, ft_cc_sm_, ft_cc_smp_, ft_cvp_, imsivs_, imsivs_sm_, imssgui_, imssgui_sm_ As Double
        Dim p_iv_, ivs_p_, p_gui_, p_gui_sm_, ft_cv_sm_ As Double
        Dim ndiaspertrab, dxincapacidad, aplica_AguiVac, ndiasmes, fci_esp As Integer
        Dim Retiro, rp, cic As Double
        Dim apinf As Double
        Try
            per = mPERIODO
            cons = mCONCEPTOS
            mtr = mTRABAJADOR
            ' The concept's AplicaUma flag picks the daily base: the UMA, or otherwise the minimum
            ' wage.
            uma = IIf(cons("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' sm (25 times the base) is the salary level at or above which the base replaces the
            ' salary in two quotas; smGDF (3 times the base) is the level above which the excess
            ' quota applies.
            sm = uma * 25
            smGDF = uma * 3
            ' A category starting with "S" adds one day to every day count below; fci_esp stays 0
            ' in this function.
            aplica_AguiVac = IIf(Mid(per.Categoria, 1, 1) = "S", 1, 0)
            '1:SI , 0:NO
            ndiasmes = System.DateTime.DaysInMonth(Year(per.FechaInicial), Month(per.FechaInicial))
            fci_esp = 0
            ' Takes the newest rate row dated no later than the period's start. With no row,
            ' every rate stays 0 and all IMSS amounts come out 0.
            dr = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' Only the newest row is read; the last three rates fall back to 0 when their column
            ' is null.
            If dr.Length > 0 Then
                x_Porcimss = dr(0)
                cfp_ = x_Porcimss("cfp")
                crpp_ = x_Porcimss("cpp")
                pimssemp_ = x_Porcimss("pdp")
                pimssobre_ = x_Porcimss("crpp")
                ft_cv_sm_ = x_Porcimss("ivp")
                ft_cc_sm_ = x_Porcimss("guard")
                p_iv_ = x_Porcimss("ivst")
                Retiro = IIf(Not IsDBNull(x_Porcimss("retiro")), x_Porcimss("retiro"), 0)
                cic = IIf(Not IsDBNull(x_Porcimss("cvp")), x_Porcimss("cvp"), 0)
                apinf = IIf(Not IsDBNull(x_Porcimss("APINF")), x_Porcimss("APINF"), 0)
            End If
            ' Non-incapacity absence days: DAUS minus DINCAP.
            ndiaspertrab = cons.Item("DAUS").Total - cons.Item("DINCAP").Total
            dxincapacidad = cons.Item("DINCAP").Total
            ' The work-risk rate comes from the worker's first employer-registration row, and is 0
            ' when the worker has none.
            dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dr.Length > 0 Then
                x_Porcimss = dr(0)
                rp = x_Porcimss("RIESGO_TRABAJO")
            Else
                rp = 0
            End If
            ' For example, base 100, 15 period days, no "S" day, 2 incapacity days and a rate of
            ' 20 give 100 × 13 × 0.20 = 260.
            imssgui_ = uma * ((per.Dias + aplica_AguiVac + fci_esp - dxincapacidad)) * (cfp_ / 100)
            'Cuota Fija de pOr dias Pagados Del Trabajador
            If mTRABAJADOR.SueldoIntegrado > smGDF Then
                ' Only the part of the integrated salary above three bases is charged; a salary of
                ' 400 with a base of 100 charges 100 per day.
                imsivs_ = ((mTRABAJADOR.SueldoIntegrado - smGDF) * (per.Dias + aplica_AguiVac + fci_esp - dxincapacidad)) * (crpp_ / 100)
            Else
                imsivs_ = 0
            End If
            imssgui_sm_ = mTRABAJADOR.SueldoIntegrado * (per.Dias + aplica_AguiVac + fci_esp - dxincapacidad) * (pimssemp_ / 100)
            imsivs_sm_ = mTRABAJADOR.SueldoIntegrado * (per.Dias + aplica_AguiVac + fci_esp - dxincapacidad) * (pimssobre_ / 100)
            ' From here on, the day count also drops the other absence days, not only incapacity.
            ft_cc_smp_ = mTRABAJADOR.SueldoIntegrado * (per.Dias + aplica_AguiVac + fci_esp - (dxincapacidad + ndiaspertrab)) * (rp / 100)
            ' At or above the 25-base level, the base times p_iv_ replaces the salary, so a higher
            ' salary does not raise this quota; this formula also leaves out fci_esp.
            If mTRABAJADOR.SueldoIntegrado >= sm Then
                ft_cvp_ = uma * (p_iv_) * (per.Dias + aplica_AguiVac - (ndiaspertrab + dxincapacidad)) * (ft_cv_sm_ / 100)
            Else
                ft_cvp_ = (mTRABAJADOR.SueldoIntegrado) * (per.Dias + aplica_AguiVac + fci_esp - (dxincapacidad + ndiaspertrab)) * (ft_cv_sm_ / 100)
            End If
            ivs_p_ = mTRABAJADOR.SueldoIntegrado * (per.Dias + aplica_AguiVac + fci_esp - (dxincapacidad + ndiaspertrab)) * (ft_cc_sm_ / 100)
            If mTRABAJADOR.SueldoIntegrado >= sm Then
                p_gui_ = uma * p_iv_ * (per.Dias + aplica_AguiVac + fci_esp - (dxincapacidad + ndiaspertrab)) * (cic / 100)
                p_gui_sm_ = (uma) * (p_iv_) * (cons.Item("DNOM").Total + cons.Item("SEPD").Total + cons.Item("DPEND").Total + fci_esp) * (apinf / 100)
            Else
                p_gui_ = mTRABAJADOR.SueldoIntegrado * (per.Dias + aplica_AguiVac + fci_esp - (dxincapacidad + ndiaspertrab)) * (cic / 100)
                p_gui_sm_ = mTRABAJADOR.SueldoIntegrado * ( _
                    cons.Item("DNOM").Total + cons.Item("SEPD").Total + cons.Item("DPEND").Total + fci_esp) * (apinf / 100)
            End If
            ' Two of the parts are stored on their own, and PIMSP gets the sum of eight parts.
            cons.Item("PROIV").Total = ft_cvp_
            cons.Item("PROCV").Total = p_gui_
            cons.Item("PIMSP").Total = imssgui_ + imsivs_ + imssgui_sm_ + imsivs_sm_ + ft_cc_smp_ + ft_cvp_ + ivs_p_ + p_gui_
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cons As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim per As CLS_PERIODO = mPERIODO
            Dim pinf As Double
            Dim aplica_AguiVac, dxincapacidad, ndiasmes, fci_esp As Integer
            aplica_AguiVac = IIf(Mid(per.Categoria, 1, 1) = "S", 1, 0)
            '1:SI , 0:NO
            ndiasmes = System.DateTime.DaysInMonth(Year(per.FechaInicial), Month(per.FechaInicial))
            fci_esp = 0
            ' One extra day is paid only when all hold: a 31-day month, a category starting with
            ' "Q", a month-end period, a worker type starting with "C", and PagoConfianza enabled.
            If ndiasmes = 31 And Mid(per.Categoria, 1, 1) = "Q" And per.IsMesFin = True And Mid(mTR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                fci_esp = 1
            End If
            ' Every absence day in DAUS is subtracted here, not only incapacity.
            dxincapacidad = cons.Item("DAUS").Total
            ' A flat 5% of the integrated salary over the counted days; for example, 400 × (15 + 1
            ' - 2) × 0.05 = 280.
            pinf = mTRABAJADOR.SueldoIntegrado * (per.Dias + aplica_AguiVac + fci_esp - dxincapacidad) * 0.05
            cons.Item("PINFP").Total = pinf
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTR As CLS_TRABAJADORc
        Dim per As CLS_PERIODO
        Dim dr() As System.Data.DataRow
        Dim ant, aplica_AguiVac, ndiasmes, fci_esp As Integer
        Dim dagui As Integer
        Dim vagui As Double
        Try
            mCON = mCONCEPTOS
            mTR = mTRABAJADOR
            per = mPERIODO
            aplica_AguiVac = IIf(Mid(per.Categoria, 1, 1) = "S", 1, 0)
            '1:SI , 0:NO
            ndiasmes = System.DateTime.DaysInMonth(Year(per.FechaInicial), Month(per.FechaInicial))
            fci_esp = 0
            If ndiasmes = 31 And Mid(per.Categoria, 1, 1) = "Q" And per.IsMesFin = True And Mid(mTR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                fci_esp = 1
            End If
            ' Completed years at the period end plus one, so a December hire with a period ending
            ' the next January gives 1.
            ant = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The bonus days come from the integration-factor row matching the worker type and
            ' this seniority.
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")
            ' Without a matching row, vagui stays 0 and AGUI is set to 0.
            If dr.Length > 0 Then
                dagui = dr(0).Item("dias_aguinaldo")
                ' The yearly bonus days are prorated over the paid days; for example, 15 bonus
                ' days, DNOM 12, SEPD 2, DPEND 0, one extra day and a daily wage of 300 give
                ' 15/365 × 15 × 300 ≈ 184.93.
                vagui = (dagui / 365) * (mCON("DNOM").Total + mCON("SEPD").Total + mCON("DPEND").Total + fci_esp) * mTRABAJADOR.SueldoDiario
            End If
            mCON.Item("AGUI").Total = vagui
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTR As CLS_TRABAJADORc
        Dim per As CLS_PERIODO
        Dim dr() As System.Data.DataRow
        Dim ant, aplica_AguiVac, ndiasmes, fci_esp As Integer
        Dim dvac As Integer
        Dim vvac As Double
        Try
            mCON = mCONCEPTOS
            mTR = mTRABAJADOR
            per = mPERIODO
            aplica_AguiVac = IIf(Mid(per.Categoria, 1, 1) = "S", 1, 0)
            '1:SI , 0:NO
            ndiasmes = System.DateTime.DaysInMonth(Year(per.FechaInicial), Month(per.FechaInicial))
            fci_esp = 0
            If ndiasmes = 31 And Mid(per.Categoria, 1, 1) = "Q" And per.IsMesFin = True And Mid(mTR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                fci_esp = 1
            End If
            ant = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Same seniority lookup as the bonus provision, reading vacation days instead; without
            ' a row, PVAC is set to 0.
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")
            If dr.Length > 0 Then
                dvac = dr(0).Item("dias_vacaciones")
                ' For example, 12 vacation days over 14 counted days at 300 a day give 12/365 × 14
                ' × 300 ≈ 138.08.
                vvac = (dvac / 365) * (mCON("DNOM").Total + mCON("SEPD").Total + mCON("DPEND").Total + fci_esp) * mTRABAJADOR.SueldoDiario
            End If
            mCON.Item("PVAC").Total = vvac
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
End Class
