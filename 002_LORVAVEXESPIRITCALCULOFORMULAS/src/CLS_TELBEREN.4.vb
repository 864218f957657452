' Computes payroll deductions for concept keys 52 through 58A, one method per concept, each
' writing the Total of entries in the concept collection it is passed. Most methods first check
' whether the concept was captured and, if so, take Total from its captured fields. Otherwise they
' derive it from other concept totals, worker data, gPARAMS02 and global tables such as
' dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Several methods read totals
' set elsewhere, such as 52 read by the pension calculation and 45 read by the voucher concept, so
' those concepts must be computed first. Each method catches any exception, shows it in a message
' box and returns without rethrowing, so a failure keeps only the totals written before it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO


    ' 52 - IMSS -
    ' 53 - VALES DE DESPENSA -
    ' 54 - F.A.P. - TRABAJADOR -
    ' 55 - PENSION ALIMENTICIA -
    ' 56 - CREDITO INFONAVIT -
    ' 56A - AJUSTE INFONAVIT -
    ' 56B - INF. PEND. DESC -
    ' 56C - AMORT. FALTAS INF. -
    ' 57 - FONACOT -
    ' 58 - CUOTA SINDICAL -
    ' 58A - CUOTA INSCRIPCION -


    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasBonos As Integer
        Dim t_52 As Double
        Dim DiasExtras As Integer
        Dim DiasFaltas As Integer
        Dim lnDias As Integer
        Dim SalarioBase As Double
        Dim CuotaInvalidez As Double
        Dim CuotaPrestaciones As Double
        Dim CuotaRiesgo As Double
        Dim lcCveConcepto As CLS_CONCEPTO
        Dim mdtTablaIMSS As DataRow
        Dim prmPeriodo As CLS_PERIODO
        Dim CuotaCesantia As Double

        Dim CPT As Double
        Dim PDT As Double
        Dim CRPT As Double
        Dim IVT As Double
        Dim CVT As Double
        Dim CVST As Integer
        Dim IVST As Integer
        Dim rowsP() As DataRow
        Dim Base_prima As Double
        Dim Base_variable As Double
        Dim expr As String
        Dim VarSalarioMinimo As Double
        Dim SalarioMinimoMes As Double
        Dim prmTrabajador As CLS_TRABAJADORc

        ' The IMSS deduction is either a captured value or the sum of five terms: t_52,
        ' CuotaPrestaciones, CuotaRiesgo, CuotaInvalidez and CuotaCesantia. Each term multiplies a
        ' salary by a rate from the dated dbPORCIMSS row and by a day count taken from concept
        ' totals.
        Try

            lcCvaConceptos = mCONCEPTOS

            prmPeriodo = mPERIODO

            prmTrabajador = mTRABAJADOR

            ' Every threshold and cap below is a multiple of this global daily value, not of the
            ' worker-specific value fetched on the next line.
            VarSalarioMinimo = gPARAMS02.SalarioMinimoDf
            SalarioMinimoMes = GetSalarioMinimo_(prmTrabajador, prmPeriodo)

            ' CInt rounds a fractional day total to the nearest integer, with halves going to the
            ' even number, so 2.5 becomes 2. DVIG is read here, before the captured branch can add
            ' to it.
            DiasExtras = CInt(lcCvaConceptos("DVIG").Total)

            lcCveConcepto = mCONCEPTOS("52")
            ' The first nonzero of Cap1, Cap2 and Cap3 becomes the total, and all three zero gives
            ' 0. Only Cap1 is also added to DVIG, and each repeated call adds it again.
            If lcCveConcepto.Capturado Then
                If lcCveConcepto.Cap1 <> 0 Then
                    lcCveConcepto.Total = lcCveConcepto.Cap1
                    mCONCEPTOS("DVIG").Total += lcCveConcepto.Cap1
                ElseIf lcCveConcepto.Cap2 <> 0 Then
                    lcCveConcepto.Total = lcCveConcepto.Cap2
                ElseIf lcCveConcepto.Cap3 <> 0 Then
                    lcCveConcepto.Total = lcCveConcepto.Cap3
                Else
                    lcCveConcepto.Total = 0
                End If
            Else

                ' A worker below this threshold pays nothing and 52A is left as it was. For
                ' example, with a daily minimum of 100 the threshold is 104.52, so an integrated
                ' salary of 104 gives 0.
                If (prmTrabajador.SueldoIntegrado < VarSalarioMinimo * 1.0452) Then
                    mCONCEPTOS("52").Total = 0
                    Exit Function
                End If


                ' Example: DVAC 6, concept 21 total 50 and concept 30 total 300 give (300 + 300) /
                ' 365, about 1.64. Base_variable divides by DiasTrabajados as Double, so zero days
                ' gives Infinity or NaN rather than an exception.
                Base_prima = ((mCONCEPTOS("DVAC").Total * (mCONCEPTOS("21").Total)) + mCONCEPTOS("30").Total) / 365

                Base_variable = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / prmTrabajador.DiasTrabajados

                SalarioBase = prmTrabajador.SueldoIntegrado

                ' The rate row is the most recent one dated on or before the pay period's start
                ' date, so recalculating an old period uses the rates in force for it.
                ' If no row qualifies, every rate stays 0 and the calculated contribution is 0.
                rowsP = dbPORCIMSS.Select("FECHA<=#" & prmPeriodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                If rowsP.Length > 0 Then
                    mdtTablaIMSS = rowsP(0)
                    ' IIf evaluates both branches, and a DBNull column becomes 0 for that rate
                    ' only. CVST and IVST are Integer, so a fractional multiple in the table is
                    ' rounded when assigned.
                    CPT = IIf(Not IsDBNull(mdtTablaIMSS.Item("cpt")), mdtTablaIMSS.Item("cpt"), 0)
                    PDT = IIf(Not IsDBNull(mdtTablaIMSS.Item("pdt")), mdtTablaIMSS.Item("pdt"), 0)
                    CRPT = IIf(Not IsDBNull(mdtTablaIMSS.Item("crpt")), mdtTablaIMSS.Item("crpt"), 0)
                    IVT = IIf(Not IsDBNull(mdtTablaIMSS.Item("ivt")), mdtTablaIMSS.Item("ivt"), 0)
                    CVT = IIf(Not IsDBNull(mdtTablaIMSS.Item("cvt")), mdtTablaIMSS.Item("cvt"), 0)
                    CVST = IIf(Not IsDBNull(mdtTablaIMSS.Item("cvst")), mdtTablaIMSS.Item("cvst"), 0)
                    IVST = IIf(Not IsDBNull(mdtTablaIMSS.Item("ivst")), mdtTablaIMSS.Item("ivst"), 0)
                End If

                ' DiasBonos counts paid days: DVIG as read at the start, plus DPEND, DVAC and
                ' DPXP. DiasFaltas counts DAUS separately, so only the first three terms below
                ' include absences.
                DiasBonos = CInt(DiasExtras + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total)
                DiasFaltas = CInt(mCONCEPTOS("DAUS").Total)
                lnDias = CInt(mCONCEPTOS("DINCAP").Total)
                ' Only salary above three times the daily minimum is charged. Example: salary 400,
                ' minimum 100, CPT 1.1 and 7 days give (400 - 300) * 0.011 * 7 = 7.7. A salary
                ' under 300 goes negative and is clamped to 0.
                t_52 = (SalarioBase - (VarSalarioMinimo * 3)) * (CPT / 100) * (DiasBonos + DiasFaltas)
                If t_52 < 0 Then
                    t_52 = 0
                End If

                ' These two terms use the full salary and add absence days to paid days. The two
                ' capped terms below use DiasBonos only.
                CuotaPrestaciones = SalarioBase * (PDT / 100) * (DiasBonos + DiasFaltas)
                CuotaRiesgo = SalarioBase * (CRPT / 100) * (DiasBonos + DiasFaltas)

                ' Salary is capped at IVST times the daily minimum. Example: IVST 25 and minimum
                ' 100 cap it at 2500, so a salary of 3000 with IVT 0.625 and 15 days gives 2500 *
                ' 0.00625 * 15 = 234.375. With no rate row IVST is 0 and the term is 0.
                If prmTrabajador.SueldoIntegrado >= IVST * VarSalarioMinimo Then
                    CuotaInvalidez = VarSalarioMinimo * IVST * (IVT / 100) * DiasBonos
                Else
                    CuotaInvalidez = prmTrabajador.SueldoIntegrado * (IVT / 100) * DiasBonos
                End If

                ' Same cap rule as the invalidity term, using the CVST multiple and the CVT rate.
                If prmTrabajador.SueldoIntegrado >= CVST * VarSalarioMinimo Then
                    CuotaCesantia = VarSalarioMinimo * CVST * (CVT / 100) * DiasBonos
                Else
                    CuotaCesantia = prmTrabajador.SueldoIntegrado * (CVT / 100) * DiasBonos
                End If


                If t_52 < 0 Then
                    t_52 = 0
                End If

                ' 52A is zeroed only on this calculated path. A captured 52 leaves 52A unchanged.
                mCONCEPTOS("52").Total = t_52 + CuotaPrestaciones + CuotaRiesgo + CuotaInvalidez + CuotaCesantia
                mCONCEPTOS("52A").Total = 0

            End If

        Catch ex As Exception
            ' Totals written before the failing step stay set.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the voucher amount between concepts 53 and 45. A captured nonzero Cap1 overrides
    ''' both. Otherwise 53 copies 45, so 45 must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            lcCvaConceptos = mCONCEPTOS

            ' Captured with Cap1 equal to 0 changes neither total.
            If lcCvaConceptos("53").Capturado Then
                If lcCvaConceptos("53").Cap1 <> 0 Then
                    lcCvaConceptos("53").Total = lcCvaConceptos("53").Cap1
                    lcCvaConceptos("45").Total = lcCvaConceptos("53").Cap1

                End If
            Else
                lcCvaConceptos("53").Total = lcCvaConceptos("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as the voucher concept. 54 and 54A both take either a captured nonzero Cap1 or
    ''' the total of concept 42, which must therefore be computed first.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            lcCvaConceptos = mCONCEPTOS
            If lcCvaConceptos("54").Capturado Then
                If lcCvaConceptos("54").Cap1 <> 0 Then
                    lcCvaConceptos("54").Total = lcCvaConceptos("54").Cap1
                    lcCvaConceptos("54A").Total = lcCvaConceptos("54").Cap1
                End If
            Else
                lcCvaConceptos("54").Total = lcCvaConceptos("42").Total
                lcCvaConceptos("54A").Total = lcCvaConceptos("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured pension copies Cap1 even when it is 0. Otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lcPeriodo As CLS_PERIODO
        Dim lcTrabajador As CLS_TRABAJADORc
        Dim Base_55 As Double
        Try
            lcTrabajador = mTRABAJADOR
            lcCvaConceptos = mCONCEPTOS
            lcPeriodo = mPERIODO

            If lcCvaConceptos("55").Capturado Then
                lcCvaConceptos("55").Total = lcCvaConceptos("55").Cap1

            Else

                ' Runs on the worker before every non-captured pension calculation.
                lcTrabajador.LoadKardexBasico()

                ' Passes the PERC, 51, 51A and 52 totals plus five zeros. This method therefore
                ' has to run after those concepts, including d_52_Imss, are computed.
                lcCvaConceptos("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(lcTrabajador.ClaveCompania, lcTrabajador.Clave, lcPeriodo.TipoNomina, lcPeriodo.Clave, lcCvaConceptos("PERC").Total, lcCvaConceptos("51").Total, lcCvaConceptos("51A").Total, lcCvaConceptos("52").Total, 0, 0, 0, 0, 0)


            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 56 from the credit type. Type 1 or 4 charges a percentage of integrated
    ''' salary per day. Type 2 charges a fixed amount per 30 days. Type 3 charges multiples of the
    ''' daily minimum per 30 days. A credit type outside 1 to 4 leaves the total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasAportacion As Double
        Dim DiasBaseBimestre1 As Double
        Dim DiasMes As Double
        Dim lcConcepto As CLS_CONCEPTO
        Dim lnDias As Integer
        Dim lcPeriodo As CLS_PERIODO
        Dim Base_56 As Double
        Dim lcTrabajador As CLS_TRABAJADORc
        Dim lcTrabajadorSueldoIntegrado As Double
        Dim rows() As DataRow
        Dim SalarioMinimoDF As Double
        Dim SalarioMinimoMes As Double
        Dim whereDias As String
        Try
            lcPeriodo = mPERIODO
            lcCvaConceptos = mANUALES
            lcTrabajador = mTRABAJADOR

            DiasMes = DateTime.DaysInMonth(lcPeriodo.FechaInicial.Year, lcPeriodo.FechaInicial.Month)

            lcConcepto = mCONCEPTOS("56")
            ' The first nonzero of Cap1, Cap2 and Cap3 becomes the total, and all three zero gives
            ' 0.
            If lcConcepto.Capturado Then
                If lcConcepto.Cap1 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap1
                ElseIf lcConcepto.Cap2 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap2
                ElseIf lcConcepto.Cap3 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap3
                Else
                    lcConcepto.Total = 0
                End If
            Else
                ' A Tipo_mov_infonavit of 1 forces the deduction to 0.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then

                            ' Each matching absence row (types F, O, P, R, S) and incapacity row
                            ' (types I, M, T) dated from FechaIniciaCredito to the period end
                            ' removes one day. Example: 15 base days with 2 absences and 1
                            ' incapacity leave 12.
                            DiasAportacion = mTRABAJADOR.DiasCalculoInfonavit

                            whereDias = "(cve146='" & lcTrabajador.Clave.Trim & "') and (fha194>=#" & Format(lcTrabajador.FechaIniciaCredito, "MM/dd/yyyy") & "# and fha194<=#" & Format(lcPeriodo.FechaFinal, "MM/dd/yyyy") & "#) and (tipo IN ('F','O','P','R','S'))"
                            rows = gdtFALTAS.Select(whereDias)
                            lnDias = rows.Length

                            whereDias = "(CLAVE_TRABAJADOR='" & lcTrabajador.Clave.Trim & "') and (FECHA>=#" & Format(lcTrabajador.FechaIniciaCredito, "MM/dd/yyyy") & "# and FECHA<=#" & Format(lcPeriodo.FechaFinal, "MM/dd/yyyy") & "#) and (tipo in ('I','M','T'))"
                            rows = gdtINCAPACIDADES.Select(whereDias)
                            lnDias = lnDias + rows.Length

                            DiasAportacion = DiasAportacion - lnDias

                            ' The proportional count is floored at 0.
                            If DiasAportacion <= 0 Then DiasAportacion = 0

                        Else
                            ' The non-proportional count adds DVIG, DVAC, DPEND and SEPD and
                            ' subtracts DAUS, with no floor. More absences than counted days gives
                            ' a negative amount.
                            DiasAportacion = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total

                            DiasAportacion = DiasAportacion - mCONCEPTOS("DAUS").Total
                        End If

                        DiasBaseBimestre1 = mTRABAJADOR.DiasTopeInfonavit
                        Dim valorInfonavit As Double = 0

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then


                            ' The cut-off date is built as a date, so it does not depend on the
                            ' current culture.
                            If (lcTrabajador.FechaOtorgamiento <= New Date(1998, 1, 30)) Then

                                SalarioMinimoMes = GetSalarioMinimo_(lcTrabajador, lcPeriodo)
                                lcTrabajadorSueldoIntegrado = lcTrabajador.SueldoIntegrado / SalarioMinimoMes

                                ' The lower bound is exclusive and the upper bound inclusive, so a
                                ' ratio equal to a row's Rango_inferior matches the row below it.
                                ' If no row matches, valorInfonavit stays 0 and the deduction is
                                ' 0.
                                rows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & lcTrabajadorSueldoIntegrado & " AND Rango_superior >= " & lcTrabajadorSueldoIntegrado)

                                If rows.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the table column of
                                    ' that name. Any other value is used as the percentage itself.
                                    If lcTrabajador.ValorCredito = 20 Then
                                        valorInfonavit = rows(0).Item("20%")
                                    ElseIf lcTrabajador.ValorCredito = 25 Then
                                        valorInfonavit = rows(0).Item("25%")
                                    ElseIf lcTrabajador.ValorCredito = 30 Then
                                        valorInfonavit = rows(0).Item("30%")
                                    Else
                                        valorInfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                valorInfonavit = mTRABAJADOR.ValorCredito
                            End If
                            ' Example: rate 20, integrated salary 500 and 15 days give 20 * 500 *
                            ' 15 / 100 = 1500.
                            lcConcepto.Total = valorInfonavit * (mTRABAJADOR.SueldoIntegrado * DiasAportacion) / 100
                            Base_56 = mTRABAJADOR.SueldoIntegrado * DiasBaseBimestre1 * (valorInfonavit / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' ValorCredito is an amount per 30 days. Example: 900 / 30 * 15 days =
                            ' 450.
                            lcConcepto.Total = (mTRABAJADOR.ValorCredito / 30) * DiasAportacion
                            Base_56 = mTRABAJADOR.ValorCredito
                            Base_56 = Base_56 / 30 * DiasBaseBimestre1
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            SalarioMinimoDF = gPARAMS02.SalarioMinimoDf

                            ' ValorCredito counts daily minimums per 30 days. Example: minimum
                            ' 100, ValorCredito 60 and 15 days give 100 * 60 / 30 * 15 = 3000.
                            lcConcepto.Total = SalarioMinimoDF * mTRABAJADOR.ValorCredito / 30 * DiasAportacion
                            Base_56 = SalarioMinimoDF * mTRABAJADOR.ValorCredito
                            Base_56 = Base_56 / 30 * DiasBaseBimestre1


                        End If
                    End If

                Else
                    lcConcepto.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Also writes concept 56, so whichever of the two concept-56 methods runs last sets the total.
    ''' It is gated by AplicaInfonavit rather than by credit type 1 to 4. Its non-proportional day
    ''' count comes from the period category rather than from day concepts.
    ''' </summary>
    Public Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasAportacion As Double
        Dim DiasMes As Double
        Dim lcConcepto As CLS_CONCEPTO
        Dim lnDias As Integer
        Dim lcPeriodo As CLS_PERIODO
        Dim valorInfonavit As Double = 0
        Dim Base_56 As Double
        Dim lcTrabajador As CLS_TRABAJADORc
        Dim lcTrabajadorSueldoIntegrado As Double
        Dim rows() As DataRow
        Dim SalarioMinimoDF As Double
        Dim SalarioMinimoMes As Double
        Dim whereDias As String

        Try
            lcPeriodo = mPERIODO
            lcCvaConceptos = mANUALES
            lcTrabajador = mTRABAJADOR

            DiasMes = DateTime.DaysInMonth(lcPeriodo.FechaInicial.Year, lcPeriodo.FechaInicial.Month)
            lcConcepto = mCONCEPTOS("56")

            ' Captured values follow the same first-nonzero rule as d_56_CreditoInfonavit.
            If lcConcepto.Capturado Then
                If lcConcepto.Cap1 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap1
                ElseIf lcConcepto.Cap2 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap2
                ElseIf lcConcepto.Cap3 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap3
                Else
                    lcConcepto.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.AplicaInfonavit Then
                        If mTRABAJADOR.InfonavitProporcional Then

                            DiasAportacion = mTRABAJADOR.DiasCalculoInfonavit

                            whereDias = "(cve146='" & lcTrabajador.Clave.Trim & "') and (fha194>=#" & Format(lcTrabajador.FechaIniciaCredito, "MM/dd/yyyy") & "# and fha194<=#" & Format(lcPeriodo.FechaFinal, "MM/dd/yyyy") & "#) and (tipo IN ('F','O','P','R','S'))"
                            rows = gdtFALTAS.Select(whereDias)
                            lnDias = 0
                            whereDias = "(CLAVE_TRABAJADOR='" & lcTrabajador.Clave.Trim & "') and (FECHA>=#" & Format(lcTrabajador.FechaIniciaCredito, "MM/dd/yyyy") & "# and FECHA<=#" & Format(lcPeriodo.FechaFinal, "MM/dd/yyyy") & "#) and (tipo in ('I','M','T'))"
                            rows = gdtINCAPACIDADES.Select(whereDias)
                            lnDias = 0
                            DiasAportacion = DiasAportacion - lnDias

                            ' The proportional count is floored at 0 as in d_56_CreditoInfonavit.
                            If DiasAportacion <= 0 Then DiasAportacion = 0
                        Else
                            ' The category must match exactly, so any other text, such as a
                            ' monthly period whose Dias is 30, falls through to the period's own
                            ' day count.
                            If lcPeriodo.Categoria = "SEMANAL" Then
                                DiasAportacion = 7
                            ElseIf lcPeriodo.Categoria = "QUINCENAL" Then
                                DiasAportacion = 15
                            Else
                                DiasAportacion = mPERIODO.Dias
                            End If
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            If (lcTrabajador.FechaOtorgamiento <= New Date(1998, 1, 30)) Then

                                SalarioMinimoMes = GetSalarioMinimo_(lcTrabajador, lcPeriodo)
                                lcTrabajadorSueldoIntegrado = lcTrabajador.SueldoIntegrado / SalarioMinimoMes

                                ' Unlike d_56_CreditoInfonavit, both bounds are inclusive here. A
                                ' ratio equal to a shared boundary can match two rows, and the
                                ' first returned row decides.
                                rows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " & lcTrabajadorSueldoIntegrado & " AND Rango_superior >= " & lcTrabajadorSueldoIntegrado)

                                If rows.Length > 0 Then
                                    If lcTrabajador.ValorCredito = 20 Then
                                        valorInfonavit = rows(0).Item("20%")
                                    ElseIf lcTrabajador.ValorCredito = 25 Then
                                        valorInfonavit = rows(0).Item("25%")
                                    ElseIf lcTrabajador.ValorCredito = 30 Then
                                        valorInfonavit = rows(0).Item("30%")
                                    Else
                                        valorInfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If

                            Else
                                valorInfonavit = mTRABAJADOR.ValorCredito

                            End If
                            ' Same per-day percentage formula as the regular method, using the
                            ' category day count.
                            lcConcepto.Total = valorInfonavit * (mTRABAJADOR.SueldoIntegrado * DiasAportacion) / 100
                            Base_56 = mTRABAJADOR.SueldoIntegrado * DiasMes * (valorInfonavit / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            lcConcepto.Total = (mTRABAJADOR.ValorCredito / 30) * DiasAportacion
                            Base_56 = mTRABAJADOR.ValorCredito
                            Base_56 = Base_56 / 30 * DiasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            SalarioMinimoDF = gPARAMS02.SalarioMinimoDf
                            lcConcepto.Total = SalarioMinimoDF * mTRABAJADOR.ValorCredito / 30 * DiasAportacion
                            Base_56 = SalarioMinimoDF * mTRABAJADOR.ValorCredito
                            Base_56 = Base_56 / 30 * DiasMes

                        End If
                    End If

                Else
                    lcConcepto.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' There is no Capturado check here. The first nonzero of Cap1, Cap2 and Cap3 is used, and all
    ''' three zero leaves the total unchanged instead of setting 0.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS
        Try

            lcCvaConceptos = mCONCEPTOS
            If lcCvaConceptos("56A").Cap1 <> 0 Then
                lcCvaConceptos("56A").Total = lcCvaConceptos("56A").Cap1
            ElseIf lcCvaConceptos("56A").Cap2 <> 0 Then
                lcCvaConceptos("56A").Total = lcCvaConceptos("56A").Cap2
            ElseIf lcCvaConceptos("56A").Cap3 <> 0 Then
                lcCvaConceptos("56A").Total = lcCvaConceptos("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry sets the total, copying Cap1 even when it is 0. Otherwise the total is
    ''' untouched.
    ''' </summary>
    Public Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            lcCvaConceptos = mCONCEPTOS

            If lcCvaConceptos("56B").Capturado Then
                lcCvaConceptos("56B").Total = lcCvaConceptos("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 56B: a captured Cap1, even 0, becomes the total, and otherwise nothing changes.
    ''' </summary>
    Public Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS
        Try

            lcCvaConceptos = mCONCEPTOS
            If lcCvaConceptos("56C").Capturado Then
                lcCvaConceptos("56C").Total = lcCvaConceptos("56C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & ex.Message)
        End Try
    End Function

    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            lcCvaConceptos = mCONCEPTOS

            ' A captured entry always takes Cap1, even 0, so Cap2 and Cap3 are consulted only when
            ' the entry is not captured and Cap1 is 0. Example: captured with Cap1 0 and Cap2 50
            ' gives 0. If all three are 0 and the entry is not captured, the total is unchanged.
            If lcCvaConceptos("57").Cap1 <> 0 Or lcCvaConceptos("57").Capturado Then
                lcCvaConceptos("57").Total = lcCvaConceptos("57").Cap1
            ElseIf lcCvaConceptos("57").Cap2 <> 0 Then
                lcCvaConceptos("57").Total = lcCvaConceptos("57").Cap2
            ElseIf lcCvaConceptos("57").Cap3 <> 0 Then
                lcCvaConceptos("57").Total = lcCvaConceptos("57").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured entry takes Cap1, or 0 when Cap1 is 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            lcCvaConceptos = mCONCEPTOS

            If lcCvaConceptos("58").Capturado Then
                If lcCvaConceptos("58").Cap1 <> 0 Then
                    lcCvaConceptos("58").Total = lcCvaConceptos("58").Cap1
                Else
                    lcCvaConceptos("58").Total = 0
                End If
            Else
                ' A flat amount per period, independent of days, charged only when the trimmed
                ' CategoriaFactor is "S" and the global amount is nonzero. Other workers keep
                ' whatever total the concept already had.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                    lcCvaConceptos("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Charges the global inscription fee once per qualifying movement. A captured entry takes
    ''' Cap1, or 0 when Cap1 is 0.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lcCvaConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lcCvaManuales As CLS_COLLECTION_CONCEPTOS
        Try
            lcCvaConceptos = mCONCEPTOS
            lcCvaManuales = mANUALES

            If lcCvaConceptos("58A").Capturado Then
                If lcCvaConceptos("58A").Cap1 <> 0 Then
                    lcCvaConceptos("58A").Total = lcCvaConceptos("58A").Cap1
                Else
                    lcCvaConceptos("58A").Total = 0
                End If

            Else
                ' And binds tighter than Or, so the last test reads (date within period) Or (DPEND
                ' above 0). The fee needs three things: last movement "A" in any case, worker type
                ' SA or SB, and either the movement inside the period or pending days. Example: an
                ' "A" movement dated before the period still qualifies when DPEND is 2. AndAlso
                ' keeps ToUpper from running on Nothing.
                If (Not mTRABAJADOR.UltimoMovimiento Is Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") _
                    And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") _
                    And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal _
                    Or lcCvaConceptos("DPEND").Total > 0) Then

                    lcCvaConceptos("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

End Class
