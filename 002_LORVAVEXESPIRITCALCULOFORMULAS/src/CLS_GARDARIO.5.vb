' Computes payroll concepts 52 through 62 for one worker and period by writing Total into the
' concept collection passed in; for 54 and 54A it also writes Saldo. The functions return no
' value. Most methods first honour a captured amount, often the first nonzero of Cap1, Cap2 and
' Cap3, and only otherwise derive a figure from other concept totals, worker fields, gPARAMS02
' parameters and global tables. Call order matters: 55 reads the totals of PERC, 51, 51A and 52,
' while 53 and 54 copy 45 and 42. Each method catches its own exceptions and shows them in a
' message box, so totals written before the failure stay in place.
Imports System.Windows.Forms
Partial Public Class CLS_GARDARIO
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
    ''' <summary>
    ''' Builds concept 52 from the worker's SueldoIntegrado and the rate row in force at the period
    ''' start. A captured value skips the calculation, and a salary under the threshold yields 0.
    ''' Concept 52A is set to 0 only on the computed path.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Dim cpt As Double
        Try
            Dim druInt As Integer, drDeg As Integer, dvigDec As Integer
            Dim ImssQ As Double, neto As Double
            Dim proDio As Double
            Dim FactDia As Integer
            Dim sbc As Double
            col = mCONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim pTRABAJDOR As CLS_TRABAJADORc
            Dim Salario_minimo As Double, x As Double
            Dim RiesgoTrabajo As Double
            Dim InvalidezVida As Double
            Dim GuarderiasPrest As Double
            Dim pdt As Double
            Dim crpt As Double
            Dim riesgoPct As Double
            Dim ivt As Double, cvt As Double
            Dim cvst, ivst As Integer
            Periodo = mPERIODO
            pTRABAJDOR = mTRABAJADOR
            Salario_minimo = gPARAMS02.SalarioMinimoDf
            x = GetSalarioMinimo_(pTRABAJDOR, Periodo)

            Dim oRow As DataRow

            dvigDec = col.Item("DVIG").Total
            Dim c52 As CLS_CONCEPTO
            c52 = mCONCEPTOS.Item("52")
            ' When captured, 52 takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are
            ' zero, then exits without touching 52A.
            If c52.Capturado Then
                If c52.Cap1 <> 0 Then
                    c52.Total = c52.Cap1
                    ' Only a Cap1 capture is also added to the DVIG total. Cap2 and Cap3 set
                    ' concept 52 alone.
                    mCONCEPTOS.Item("DVIG").Total += c52.Cap1
                ElseIf c52.Cap2 <> 0 Then
                    c52.Total = c52.Cap2
                ElseIf c52.Cap3 <> 0 Then
                    c52.Total = c52.Cap3
                Else
                    c52.Total = 0
                End If
                Exit Function
            End If
            ' Example: with SalarioMinimoDf 100 the cut-off is 104.52. A SueldoIntegrado of 104
            ' gives 0 and exits early, leaving 52A as it was.
            If pTRABAJDOR.SueldoIntegrado < (Salario_minimo * 1.0452) Then
                col.Item("52").Total = 0
                Exit Function
            End If
            cpt = ((col.Item("DVAC").Total * (col.Item("21").Total) + col.Item("30").Total) / 365)
            proDio = (col.Item("10").Total + col.Item("19").Total + col.Item("18").Total + col.Item("17").Total + col.Item("45").Total) / pTRABAJDOR.DiasTrabajados
            sbc = pTRABAJDOR.SueldoIntegrado

            Dim rowsA As System.Data.DataRow()
            ' Uses the newest rate row dated no later than the period's start. If there is no
            ' row, every rate stays 0, every part below comes out 0, and concept 52 is 0.
            rowsA = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If rowsA.Length > 0 Then
                oRow = rowsA(0)
                ' The row's cpt column feeds crpt, the excess-quota rate used below, while its
                ' crpt column feeds riesgoPct. A DBNull column counts as 0.
                crpt = IIf(IsDBNull(oRow("cpt")) = False, oRow("cpt"), 0)
                pdt = IIf(IsDBNull(oRow("pdt")) = False, oRow("pdt"), 0)
                riesgoPct = IIf(IsDBNull(oRow("crpt")) = False, oRow("crpt"), 0)
                ivt = IIf(IsDBNull(oRow("ivt")) = False, oRow("ivt"), 0)
                cvt = IIf(IsDBNull(oRow("cvt")) = False, oRow("cvt"), 0)
                ' cvst and ivst are Integer variables, so a fractional multiple in the row is
                ' converted to a whole number on assignment.
                cvst = IIf(IsDBNull(oRow("cvst")) = False, oRow("cvst"), 0)
                ivst = IIf(IsDBNull(oRow("ivst")) = False, oRow("ivst"), 0)
            End If

            ' FactDia sums the DVIG, DPEND, DVAC and DPXP totals. drDeg (DAUS) is added only for
            ' ImssQ, neto and RiesgoTrabajo, not for the two capped parts.
            FactDia = dvigDec + col.Item("DPEND").Total + col.Item("DVAC").Total + col.Item("DPXP").Total
            drDeg = col.Item("DAUS").Total
            druInt = col.Item("DINCAP").Total

            ' Only the part of sbc above three times Salario_minimo pays this rate. Example:
            ' minimum 100, sbc 400, rate 1.1, FactDia 15, drDeg 0 gives (400 - 300) * 0.011 * 15 =
            ' 16.5. An sbc of 250 gives a negative figure, which is clamped to 0.
            ImssQ = (sbc - (Salario_minimo * 3)) * (crpt / 100) * (FactDia + drDeg)
            If ImssQ < 0 Then ImssQ = 0
            ' neto and RiesgoTrabajo apply their rates to the full sbc over FactDia plus drDeg,
            ' with no floor or cap.
            neto = (sbc * (pdt / 100) * (FactDia + drDeg))
            RiesgoTrabajo = (sbc * (riesgoPct / 100) * (FactDia + drDeg))

            ' The base is capped at ivst times Salario_minimo and multiplied by FactDia only.
            ' Example: minimum 100, ivst 25, ivt 0.625, FactDia 15. A salary of 400 is under the
            ' 2500 cap, giving 400 * 0.00625 * 15 = 37.5. A salary of 3000 is charged on 2500,
            ' giving 234.375.
            If pTRABAJDOR.SueldoIntegrado >= ivst * Salario_minimo Then
                InvalidezVida = Salario_minimo * ivst * (ivt / 100) * FactDia
            Else
                InvalidezVida = (pTRABAJDOR.SueldoIntegrado * (ivt / 100) * (FactDia))
            End If
            ' Uses the same capped-base rule with the cvst multiple and the cvt rate.
            If pTRABAJDOR.SueldoIntegrado >= cvst * Salario_minimo Then
                GuarderiasPrest = Salario_minimo * cvst * (cvt / 100) * FactDia
            Else
                GuarderiasPrest = pTRABAJDOR.SueldoIntegrado * (cvt / 100) * FactDia
            End If

            If ImssQ < 0 Then ImssQ = 0
            ' Concept 52 is the sum of all five parts. With no rate row, every part and the sum
            ' are 0.
            col.Item("52").Total = ImssQ + neto + RiesgoTrabajo + InvalidezVida + GuarderiasPrest
            col.Item("52A").Total = 0
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' If captured with a nonzero Cap1, 53 takes Cap1 and concept 45 is overwritten with the same
    ''' amount. If captured with Cap1 of 0, nothing changes. If not captured, 53 mirrors the current
    ''' total of 45, so 45 must already be settled.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            col = mCONCEPTOS
            If col.Item("53").Capturado Then
                If col.Item("53").Cap1 <> 0 Then
                    col.Item("53").Total = col.Item("53").Cap1
                    col.Item("45").Total = col.Item("53").Cap1
                End If
            Else
                col.Item("53").Total = col.Item("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concepts 54 and 54A always receive the same total. A captured nonzero Cap1 sets both totals
    ''' but leaves their Saldo untouched. When not captured, both copy concept 42 and their Saldo is
    ''' recomputed.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            col = mCONCEPTOS
            If col.Item("54").Capturado Then
                If col.Item("54").Cap1 <> 0 Then
                    col.Item("54").Total = col.Item("54").Cap1
                    col.Item("54A").Total = col.Item("54").Cap1
                End If
            Else
                col.Item("54").Total = col.Item("42").Total
                col.Item("54A").Total = col.Item("42").Total
                ' Only the annual 54 entry is tested; when it is present, the 54A annual entry is
                ' read too. Example: AcumuladoAnual 1200 plus Total 100 gives Saldo 1300. Without
                ' the annual entry, Saldo is just 100.
                If (mANUALES.Item("54") Is Nothing = False) Then
                    col.Item("54").Saldo = mANUALES.Item("54").AcumuladoAnual + col.Item("54").Total
                    col.Item("54A").Saldo = mANUALES.Item("54A").AcumuladoAnual + col.Item("54A").Total
                Else
                    col.Item("54").Saldo = col.Item("54").Total
                    col.Item("54A").Saldo = col.Item("54A").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 55 takes Cap1 even when it is 0. Otherwise LoadKardexBasico runs first, then the
    ''' shared CLS_CONCEPTO routine receives the company, worker, payroll type and period keys. It
    ''' also gets the current totals of PERC, 51, 51A and 52, and five trailing amounts of 0, so
    ''' those four concepts must already be computed.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim CLC As Double
        Try

            oTrabajador = mTRABAJADOR
            col = mCONCEPTOS
            oPeriodo = mPERIODO
            If col.Item("55").Capturado Then
                col.Item("55").Total = col.Item("55").Cap1
            Else
                oTrabajador.LoadKardexBasico()
                col.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(oTrabajador.ClaveCompania, oTrabajador.Clave, oPeriodo.TipoNomina, oPeriodo.Clave, col.Item("PERC").Total, col.Item("51").Total, col.Item("51A").Total, col.Item("52").Total, 0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56 is always set to 0, whatever the captures or worker data.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim DiasFaltaAcum As Double
            Dim c56 As CLS_CONCEPTO
            c56 = mCONCEPTOS.Item("56")
            c56.Total = 0
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 56 from captures or from the worker's credit type, ValorCredito and the number
    ''' of days charged in this period.
    ''' </summary>
    Public Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ds As DataRow()
            Dim factor As Double = 0
            Dim desc56 As Double
            Dim DiasMes As Integer
            Dim DiasD56Qna As Double
            Dim inhabiles As Integer
            Dim str As String
            Dim DiasFaltaAcum As Double
            Dim col As CLS_COLLECTION_CONCEPTOS
            Dim CpPeriodo As CLS_PERIODO
            Dim SMdf As Double
            Dim c56 As CLS_CONCEPTO
            Dim oTrabajador As CLS_TRABAJADORc
            Dim rowsD As System.Data.DataRow()
            Dim valSB As Double
            CpPeriodo = mPERIODO
            col = mANUALES
            oTrabajador = mTRABAJADOR

            ' DiasMes is the day count of the calendar month of FechaInicial and only scales the
            ' monthly figure desc56.
            DiasMes = Date.DaysInMonth(CpPeriodo.FechaInicial.Year, CpPeriodo.FechaInicial.Month)
            '========================
            ' Ajustes de credito
            '========================
            c56 = mCONCEPTOS.Item("56")
            ' When captured, 56 takes the first nonzero of Cap1, Cap2 and Cap3, else 0.
            If c56.Capturado Then
                If c56.Cap1 <> 0 Then
                    c56.Total = c56.Cap1
                ElseIf c56.Cap2 <> 0 Then
                    c56.Total = c56.Cap2
                ElseIf c56.Cap3 <> 0 Then
                    c56.Total = c56.Cap3
                Else
                    c56.Total = 0
                End If
            Else
                ' A Tipo_mov_infonavit of 1 forces 0. If AplicaInfonavit is false, the total keeps
                ' its previous value.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.AplicaInfonavit Then
                        ' Proportional credits use DiasCalculoInfonavit, floored at 0. Otherwise a
                        ' SEMANAL period counts 7 days, a QUINCENAL one 15, and any other category
                        ' the period's Dias.
                        If mTRABAJADOR.InfonavitProporcional Then
                            DiasD56Qna = mTRABAJADOR.DiasCalculoInfonavit
                            str = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(CpPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            ds = gdtFALTAS.Select(str)
                            inhabiles = 0
                            str = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (FECHA>='" & Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(CpPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            ds = gdtINCAPACIDADES.Select(str)
                            inhabiles = 0

                            DiasD56Qna = DiasD56Qna - inhabiles
                            If DiasD56Qna <= 0 Then DiasD56Qna = 0
                        Else
                            If CpPeriodo.Categoria = "SEMANAL" Then
                                DiasD56Qna = 7
                            ElseIf CpPeriodo.Categoria = "QUINCENAL" Then
                                DiasD56Qna = 15
                            Else
                                DiasD56Qna = CpPeriodo.Dias
                            End If
                        End If

                        ' Credit types 1 and 4 are a percentage of SueldoIntegrado.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' For credits granted on or before the cut-off in the code,
                            ' SueldoIntegrado divided by GetSalarioMinimo_ selects the
                            ' gdtDESCUENTOsINFONAVIT row whose range contains it. A ValorCredito
                            ' of 20, 25 or 30 then picks that column; any other value is used as
                            ' the factor directly. If no row matches, factor stays 0 and so does
                            ' the total.
                            If (oTrabajador.FechaOtorgamiento <= CDate("30/1/1998")) Then
                                SMdf = GetSalarioMinimo_(oTrabajador, CpPeriodo)
                                valSB = oTrabajador.SueldoIntegrado / SMdf
                                rowsD = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " & valSB & " AND Rango_superior >= " & valSB)
                                If (rowsD.Length > 0) Then
                                    If (oTrabajador.ValorCredito = 20) Then
                                        factor = CDbl(rowsD(0).Item("20%"))
                                    ElseIf (oTrabajador.ValorCredito = 25) Then
                                        factor = CDbl(rowsD(0).Item("25%"))
                                    ElseIf (oTrabajador.ValorCredito = 30) Then
                                        factor = CDbl(rowsD(0).Item("30%"))
                                    Else
                                        factor = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                factor = mTRABAJADOR.ValorCredito
                            End If
                            ' Example: factor 20, SueldoIntegrado 300, 15 days gives 20 * 300 * 15
                            ' / 100 = 900. desc56 applies the same factor over DiasMes.
                            c56.Total = factor * (mTRABAJADOR.SueldoIntegrado * DiasD56Qna) / 100
                            desc56 = mTRABAJADOR.SueldoIntegrado * DiasMes * (factor / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 is a fixed monthly ValorCredito prorated on a 30-day month.
                            ' Example: 1500 / 30 * 15 = 750.
                            c56.Total = mTRABAJADOR.ValorCredito / 30 * DiasD56Qna
                            desc56 = mTRABAJADOR.ValorCredito
                            desc56 = desc56 / 30 * DiasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim smdfInfo As Double
                            smdfInfo = gPARAMS02.SalarioMinimoDf
                            ' Type 3 multiplies ValorCredito by gPARAMS02.SalarioMinimoDf rather
                            ' than GetSalarioMinimo_, then prorates on 30 days. Any other credit
                            ' type leaves the total unchanged.
                            c56.Total = smdfInfo * mTRABAJADOR.ValorCredito / 30 * DiasD56Qna
                            desc56 = smdfInfo * mTRABAJADOR.ValorCredito
                            desc56 = desc56 / 30 * DiasMes
                        End If
                    End If
                Else
                    c56.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capturado is not checked: the first nonzero of Cap1, Cap2 and Cap3 wins. If all three are 0,
    ''' the total keeps its previous value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            col = mCONCEPTOS
            If col.Item("56A").Cap1 <> 0 Then
                col.Item("56A").Total = col.Item("56A").Cap1
            ElseIf col.Item("56A").Cap2 <> 0 Then
                col.Item("56A").Total = col.Item("56A").Cap2
            ElseIf col.Item("56A").Cap3 <> 0 Then
                col.Item("56A").Total = col.Item("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry sets 56B, taking Cap1 even if it is 0. Otherwise the total is
    ''' untouched.
    ''' </summary>
    Public Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            col = mCONCEPTOS
            If col.Item("56B").Capturado Then
                col.Item("56B").Total = col.Item("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rule as 56B, applied to concept 56C.
    ''' </summary>
    Public Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            col = mCONCEPTOS
            If col.Item("56C").Capturado Then
                col.Item("56C").Total = col.Item("56C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & ex.Message)
        End Try
    End Function
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            col = mCONCEPTOS
            ' A captured 57, or any nonzero Cap1, takes Cap1. So a capture with Cap1 of 0 yields 0
            ' even when Cap2 or Cap3 is set.
            If col.Item("57").Cap1 <> 0 Or col.Item("57").Capturado Then
                col.Item("57").Total = col.Item("57").Cap1
            ElseIf col.Item("57").Cap2 <> 0 Then
                col.Item("57").Total = col.Item("57").Cap2
            ElseIf col.Item("57").Cap3 <> 0 Then
                col.Item("57").Total = col.Item("57").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture takes Cap1, or 0 when Cap1 is zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Dim Band As Boolean
        Try
            col = mCONCEPTOS
            If col.Item("58").Capturado Then
                If col.Item("58").Cap1 <> 0 Then
                    col.Item("58").Total = col.Item("58").Cap1
                Else
                    col.Item("58").Total = 0
                End If
            Else
                ' When not captured, only a worker whose trimmed CategoriaFactor is S gets the
                ' flat CuotaSindicalMonto, and only when that amount is nonzero. Otherwise the
                ' total is left unchanged.
                Band = (mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0)
                If Band Then
                    col.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture takes Cap1 or 0. Otherwise InscripcionSindical is charged when the conditions
    ''' below hold, and the total is untouched when they do not.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Dim col2 As CLS_COLLECTION_CONCEPTOS
        Dim Band As Boolean
        Dim baja As Boolean
        Try
            col = mCONCEPTOS
            col2 = mANUALES
            If col.Item("58A").Capturado Then
                If col.Item("58A").Cap1 <> 0 Then
                    col.Item("58A").Total = col.Item("58A").Cap1
                Else
                    col.Item("58A").Total = 0
                End If
            Else
                ' UltimoMovimiento is compared case-insensitively with A, and Nothing counts as no
                ' match.
                baja = ((mTRABAJADOR.UltimoMovimiento Is Nothing = False AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A"))
                Band = baja And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB")
                ' And binds tighter than Or, so the test is (FechaUltimoMov within the period) Or
                ' (DPEND above 0). That result is then combined with the earlier movement and
                ' TipoTrabajador SA/SB checks.
                Band = Band And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or col.Item("DPEND").Total > 0)
                If Band Then
                    col.Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Dim SMdF2 As Double
        Dim FactorDeAlimento As Integer
        Dim Band As Boolean
        Dim Periodo As CLS_PERIODO
        Dim pTRABAJDOR As CLS_TRABAJADORc
        Dim SMdf As Double
        Try
            col = mCONCEPTOS
            pTRABAJDOR = mTRABAJADOR
            Periodo = mPERIODO
            SMdf = gPARAMS02.SalarioMinimoDf
            ' The salary threshold is SMdf * 2 * 1.2. Example: SalarioMinimoDf 100 gives 240.
            SMdF2 = SMdf * 2 * 1.2
            If col.Item("59").Capturado Then
                If col.Item("59").Cap1 <> 0 Then
                    col.Item("59").Total = col.Item("59").Cap1
                Else
                    col.Item("59").Total = 0
                End If
            Else
                ' The daily salary must strictly exceed the threshold and DescuentoComedor must be
                ' on. The charge is 20% of SMdf per DVIG plus DPEND day; example: 100 * 0.2 * 15 =
                ' 300. When not captured and the test fails, the total is unchanged.
                Band = ((pTRABAJDOR.SueldoDiario > SMdF2) AndAlso gPARAMS02.DescuentoComedor)
                If Band Then
                    FactorDeAlimento = col.Item("DVIG").Total + col.Item("DPEND").Total
                    col.Item("59").Total = (SMdf * 0.2) * FactorDeAlimento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capturado is ignored: the first nonzero of Cap1, Cap2 and Cap3 is used. If all are zero, the
    ''' previous total is kept.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            col = mCONCEPTOS
            If col.Item("60A").Cap1 <> 0 Then
                col.Item("60A").Total = col.Item("60A").Cap1
            ElseIf col.Item("60A").Cap2 <> 0 Then
                col.Item("60A").Total = col.Item("60A").Cap2
            ElseIf col.Item("60A").Cap3 <> 0 Then
                col.Item("60A").Total = col.Item("60A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same first-nonzero rule as 60A, applied to concept 60B.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Try
            col = mCONCEPTOS
            If col.Item("60B").Cap1 <> 0 Then
                col.Item("60B").Total = col.Item("60B").Cap1
            ElseIf col.Item("60B").Cap2 <> 0 Then
                col.Item("60B").Total = col.Item("60B").Cap2
            ElseIf col.Item("60B").Cap3 <> 0 Then
                col.Item("60B").Total = col.Item("60B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same first-nonzero rule as 60A, applied to concept 61.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim col As CLS_COLLECTION_CONCEPTOS
        Dim ctoVar As String
        Dim MiTAB As Object
        Dim mTrab As CLS_TRABAJADORc
        Try
            mTrab = mTRABAJADOR
            col = mCONCEPTOS
            If col.Item("61").Cap1 <> 0 Then
                col.Item("61").Total = col.Item("61").Cap1
            ElseIf col.Item("61").Cap2 <> 0 Then
                col.Item("61").Total = col.Item("61").Cap2
            ElseIf col.Item("61").Cap3 <> 0 Then
                col.Item("61").Total = col.Item("61").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes Cap1, or 0 when Cap1 is zero, regardless of Capturado. Cap2 and Cap3 are never read.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
End Class
