' Computes payroll deduction concepts for one worker and period by reading and writing the Total
' of entries in a concept collection keyed by code. Each method first honours captured values (the
' Capturado flag and Cap1, Cap2, Cap3). Otherwise it derives the total from other concepts, worker
' fields, gPARAMS02 settings and global DataTables. Call order matters: d_53 reads 45 and 45A,
' d_54 reads 42, and d_55 reads PERC, 51, 51A and 52, so those concepts must already be computed.
' The functions declare no return type and assign no return value, so their only results are the
' changes they make to the collection. Exceptions are shown in a MessageBox and not rethrown, so a
' failure can leave totals partly updated.
Imports System.Windows.Forms

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the social-security deduction 52 from five components. Each component is a percentage
    ''' of the integrated salary, or of a capped or excess part of it, times a day count. The rates
    ''' come from the latest row of dbPORCIMSS. GDAN is the same collection object as mCONCEPTOS, so
    ''' GDAN("52") and the With block's members refer to the same concept.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

        Dim GDAN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim DiasDelMes As Integer
        Dim DiasTotal As Integer
        Dim DiasDelMesG As Integer, tpextra As Integer
        Dim DiasMes As Integer, DiasMesE As Integer, DiasMesC As Integer
        Dim GDAAc As CLS_COLLECTION_CONCEPTOS = mANUALES

        Dim periodo As CLS_PERIODO = mPERIODO
        Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR

        Dim AnualE As Double
        Dim agg1 As Double
        Dim EmpNuevo As Integer = 0

        Dim CuotaFija As Double, ComElect As Double, DineroCF As Double, InvaVida As Double, CesantiaCV As Double
        Dim CesantiaCVST As Integer, InvalidezCVST As Integer

        Dim DiasDelMesC As Integer
        Dim Salario As Double = gPARAMS02.SalarioMinimoDf
        Dim SalarioMinimo As Double = GetSalarioMinimo_(trabajador, periodo)

        ' DiasMes first holds the calendar days of the period's starting month. It is used only in
        ' the 31-day test below and is then overwritten inside the With block.
        DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


        ' DiasTotal starts from the annual collection's monthly DAUS accumulation, minus the
        ' monthly DINCAP, DIASM and DIAST accumulations.
        DiasTotal = GDAAc("DAUS").AcumuladoMensual
        DiasTotal -= (GDAAc("DINCAP").AcumuladoMensual + GDAAc("DIASM").AcumuladoMensual + GDAAc("DIAST").AcumuladoMensual)
        ' tpextra is never assigned here, so it keeps its default of 0 and the Else branch sets
        ' DiasTotal to 0. DiasMesC then equals this period's DiasDelMes, clamped at zero.
        If tpextra >= 7 Then
            DiasTotal -= 7
        Else
            DiasTotal = 0
        End If

        ' Period-level version of the same subtraction. For example, DAUS 2 and DINCAP 1 with the
        ' others at 0 gives DiasDelMes = 1.
        DiasDelMes = GDAN("DAUS").Total
        DiasDelMes -= (GDAN("DINCAP").Total + GDAN("DIASM").Total + GDAN("DIAST").Total)

        DiasMesC = DiasTotal + DiasDelMes
        DiasMesC = IIf(DiasMesC < 0, 0, DiasMesC)

        ' DiasDelMesG is the base count of paid days for the period: the sum of six day concepts.
        DiasDelMesG = GDAN("DVIG").Total + GDAN("DVAC").Total + GDAN("DPEND").Total + GDAN("DIASC").Total + GDAN("SEPD").Total + GDAN("DPXP").Total

        EmpNuevo = 0

        ' EmpNuevo becomes 1 only when every condition holds: a 31-day month, a category starting
        ' with Q, the period closing the month, a worker type starting with C, and PagoConfianza
        ' enabled. VB's And does not short-circuit, so TipoTrabajador.Trim is evaluated even when
        ' an earlier test is false.
        If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
            EmpNuevo = 1
        End If

        With mCONCEPTOS("52")

            ' DiasMesE, DiasMes and DiasDelMesC get the same value, and the DINCAP, DIASM and
            ' DIAST totals are subtracted again after already being taken out of DiasDelMes.
            ' Example: G=15, DAUS=2, DINCAP=1 gives DiasDelMes=1 and DiasMesE=15+1-1=15.
            DiasMesE = DiasDelMesG + DiasDelMes - (GDAN("DINCAP").Total + GDAN("DIASM").Total + GDAN("DIAST").Total)

            DiasMes = DiasDelMesG + DiasDelMes - (GDAN("DINCAP").Total + GDAN("DIASM").Total + GDAN("DIAST").Total)

            DiasDelMesC = DiasDelMesG + DiasDelMes - (GDAN("DINCAP").Total + GDAN("DIASM").Total + GDAN("DIAST").Total)

            ' diasMesCalculo and agg4 are equal. They leave out DAUS and subtract only the three
            ' absence concepts: with G=15 and DINCAP=1 both are 14.
            Dim diasMesCalculo As Integer = DiasDelMesG - (GDAN("DINCAP").Total + GDAN("DIASM").Total + GDAN("DIAST").Total)

            Dim agg4 As Integer = DiasDelMesG - (GDAN("DINCAP").Total + GDAN("DIASM").Total + GDAN("DIAST").Total)

            ' A captured entry takes the first nonzero of Cap1, Cap2, Cap3. Only the Cap1 path
            ' also adds the amount to DNOM's total. If all three are zero, the total is 0.
            If .Capturado Then
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                    mCONCEPTOS("DNOM").Total += .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            ElseIf trabajador.SueldoIntegrado < Salario * 1.0452 Then
                GDAN("52").Total = 0
            Else

                AnualE = ((GDAN("DVAC").Total * GDAN("21").Total) + GDAN("30").Total) / 365

                agg1 = (GDAN("10").Total + GDAN("19").Total + GDAN("18").Total + GDAN("17").Total + GDAN("45").Total) / DiasDelMesG

                Dim SDI As Double
                SDI = trabajador.SueldoIntegrado

                ' Takes the rate row with the latest FECHA not after the current moment, so the
                ' rate in force today is used, not one tied to the period dates. With no row, all
                ' rates stay 0 and the computed total is 0.
                Dim dr() As Data.DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If dr.Length > 0 Then
                    With dr(0)
                        CuotaFija = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                        ComElect = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                        DineroCF = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                        InvaVida = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                        CesantiaCV = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                        ' cvst and ivst are salary multiples used as caps. They are stored in
                        ' Integer variables, so fractional table values are rounded on assignment.
                        CesantiaCVST = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                        InvalidezCVST = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                    End With
                End If

                Dim DiasDelMesI As Integer = GDAN("DVIG").Total + GDAN("DVAC").Total + GDAN("DPEND").Total + GDAN("DIASC").Total + GDAN("SEPD").Total + EmpNuevo + GDAN("DPXP").Total
                Dim DiasDelMesIncAus As Integer = GDAN("DINCAP").Total + GDAN("DIASM").Total + GDAN("DIAST").Total

                If periodo.Categoria = "QUINCENAL" And DiasDelMesIncAus >= 15 Then
                    DiasDelMesI -= EmpNuevo
                End If

                Dim DiasDelMesAuS As Integer = GDAN("DAUS").Total - DiasDelMesIncAus

                DiasDelMesI = IIf(DiasDelMesI <= 0, 0, DiasDelMesI)
                DiasDelMesIncAus = IIf(DiasDelMesIncAus <= 0, 0, DiasDelMesIncAus)
                DiasDelMesAuS = IIf(DiasDelMesAuS <= 0, 0, DiasDelMesAuS)

                If DiasMesC > 7 Then
                End If

                If DiasDelMesI < DiasDelMesIncAus + DiasDelMesAuS Then
                    DiasDelMesIncAus = 0
                End If

                ' Applies only to the part of SDI above three times Salario, floored at 0.
                ' Example: SDI 800 and Salario 200 give an excess of 200; at CuotaFija 0.4 that is
                ' 0.8 a day, times 15 days = 12.
                Dim totalInvaVida As Double = ((SDI - (Salario * 3)) * (CuotaFija / 100)) * DiasMesE
                If totalInvaVida < 0 Then
                    totalInvaVida = 0
                End If

                ' The ComElect and DineroCF components apply their percentage to the full SDI,
                ' using the day counts set at the top of the With block.
                Dim totalComElect As Double = (SDI * (ComElect / 100)) * DiasMes
                Dim totalDineroCF As Double = (SDI * (DineroCF / 100)) * DiasDelMesC
                Dim totalInvaVidaST, totalCesantiaST As Double
                ' Caps the base at InvalidezCVST times Salario. With ivst 25 and Salario 200, a
                ' salary of 6000 is charged on 5000, while a salary of 4000 is charged on itself.
                If trabajador.SueldoIntegrado >= InvalidezCVST * Salario Then
                    totalInvaVidaST = ((Salario * InvalidezCVST) * (InvaVida / 100)) * diasMesCalculo
                Else
                    totalInvaVidaST = ((trabajador.SueldoIntegrado) * (InvaVida / 100)) * diasMesCalculo
                End If

                ' Uses the same capping rule with CesantiaCVST and CesantiaCV, applied over agg4
                ' days.
                If trabajador.SueldoIntegrado >= CesantiaCVST * Salario Then
                    totalCesantiaST = ((Salario * CesantiaCVST) * (CesantiaCV / 100)) * agg4
                Else
                    totalCesantiaST = ((trabajador.SueldoIntegrado) * (CesantiaCV / 100)) * agg4
                End If

                If totalInvaVida < 0 Then
                    totalInvaVida = 0
                End If

                ' The deduction is the plain sum of the five components, and 52A is reset to 0
                ' whenever this branch runs.
                GDAN("52").Total = totalInvaVida + totalComElect + totalDineroCF + totalInvaVidaST + totalCesantiaST

                GDAN("52A").Total = 0


            End If

        End With

    Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount overwrites both 53 and 45 with Cap1. Otherwise 53 is the sum of 45 and
    ''' 45A, which must already hold their final values.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total + .Item("45A").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 53B only from a captured Cap1. When not captured, the existing total is left as it is.
    ''' The empty With blocks have no effect.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                With mTRABAJADOR
                End With

                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 53C only from a captured Cap1; otherwise the existing total is kept.
    ''' </summary>
    Public Function d_53C_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                With mTRABAJADOR
                End With
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps 54 and 54A equal. Both take Cap1 when captured and nonzero, or mirror concept 42 when
    ''' not captured. A captured zero leaves both unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 = 0 Then
                    Else
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If

                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When not captured, the worker's kardex is loaded first, then the amount is delegated to
    ''' CalculaPensionAlimenticia with the PERC, 51, 51A and 52 totals. This is why the deduction 52
    ''' must be computed before this method runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing-credit deduction 56 in three stages: captured values first, then a
    ''' count of chargeable days, then one of three formulas chosen by credit type. When
    ''' Tipo_mov_infonavit is 1 the total becomes 0. Credit types outside 1 to 4 leave the total
    ''' unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

        With mPERIODO
        End With

            Dim AusTot As Integer
        Dim porcentajeInfonavitCalculo As Double = 0
        ' DTSM starts as the days in the period's month and is later replaced by the worker's
        ' DiasTopeInfonavit.
        Dim DTSM As Double = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
        Dim dr() As Data.DataRow
        Dim gdaaC As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim SDI As Double

            With mCONCEPTOS("56")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If

                    Else
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                                Dim DiasProp As Double
                                ' In proportional mode the base days are reduced by one for each
                                ' matching row in the absence and incapacity tables. The matched
                                ' rows fall between the credit start date and the period end date
                                ' and have the listed type codes. The result is floored at 0.
                                If mTRABAJADOR.InfonavitProporcional Then

                                    DiasProp = mTRABAJADOR.DiasCalculoInfonavit
                                    'Calcular Ausentismos
                                    Dim cadena As String

                                    ' The filter embeds the dates as dd/MM/yyyy string literals
                                    ' and the worker's trimmed key.
                                    cadena = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    dr = gdtFALTAS.Select(cadena)
                                    AusTot = dr.Length
                                    cadena = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    dr = gdtINCAPACIDADES.Select(cadena)
                                    AusTot += dr.Length

                                    DiasProp -= AusTot
                                    If DiasProp <= 0 Then
                                        DiasProp = 0
                                    End If

                                Else
                                    ' Outside proportional mode the days are five day concepts
                                    ' minus DAUS. This result is not floored, so it can be
                                    ' negative.
                                    DiasProp = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                    DiasProp -= mCONCEPTOS("DAUS").Total
                                End If

                                'DTSM = Días de Tope del Credito
                                DTSM = mTRABAJADOR.DiasTopeInfonavit
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'Porcentaje - Estimulo
                                    ' For percentage and stimulus credits granted on or before
                                    ' that date, the percentage comes from gdtDESCUENTOsINFONAVIT.
                                    ' The row is found by how many times GetSalarioMinimo_ fits
                                    ' into the integrated salary, with the lower bound exclusive
                                    ' and the upper bound inclusive.
                                    If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                        Dim ValorUMA As Double
                                        ValorUMA = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                        Dim ValorVecesUMA As Double
                                        ValorVecesUMA = mTRABAJADOR.SueldoIntegrado / ValorUMA
                                        Dim mDr() As Data.DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & ValorVecesUMA & " AND Rango_superior >= " & ValorVecesUMA)
                                        If mDr.Length > 0 Then
                                            ' Values of 20, 25 or 30 select the matching table
                                            ' column. Any other value is used directly as the
                                            ' percentage. If no table row matches, the percentage
                                            ' stays 0.
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                porcentajeInfonavitCalculo = mDr(0).Item("20%")
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                porcentajeInfonavitCalculo = mDr(0).Item("25%")
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                porcentajeInfonavitCalculo = mDr(0).Item("30%")
                                            Else
                                                porcentajeInfonavitCalculo = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        porcentajeInfonavitCalculo = mTRABAJADOR.ValorCredito
                                    End If
                                    ' Example: 20 percent of an integrated salary of 500 over 15
                                    ' days gives 20 * (500 * 15) / 100 = 1500.
                                    .Total = porcentajeInfonavitCalculo * (mTRABAJADOR.SueldoIntegrado * DiasProp) / 100
                                    SDI = mTRABAJADOR.SueldoIntegrado * DTSM * (porcentajeInfonavitCalculo / 100)
                                ElseIf mTRABAJADOR.TipoCredito = 2 Then 'Cuota Fija
                                    ' A fixed monthly quota is prorated over 30 days: a quota of
                                    ' 3000 with 15 days gives 1500.
                                    .Total = mTRABAJADOR.ValorCredito / 30 * DiasProp
                                    SDI = mTRABAJADOR.ValorCredito
                                    SDI = SDI / 30 * DTSM
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then 'Veces Salario Mínimo
                                    Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf

                                    ' Uses gPARAMS02.SalarioMinimoDf rather than
                                    ' GetSalarioMinimo_, times the credit multiple, prorated over
                                    ' 30 days.
                                    .Total = SalarioMinimo * mTRABAJADOR.ValorCredito / 30 * DiasProp
                                    SDI = SalarioMinimo * mTRABAJADOR.ValorCredito
                                    SDI = SDI / 30 * DTSM
                            End If

                end If
                        Else
                            .Total = 0
                        End If
                    End If
        End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. If all three are
    ''' zero, the total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-nonzero rule for 56C. The extra parameters are not read.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured entry uses Cap1 or 0. Otherwise the fixed CuotaSindicalMonto is charged only to
    ''' workers whose CategoriaFactor is S, and only when that amount is nonzero. In other cases the
    ''' total is left unchanged.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, the InscripcionSindical fee is charged to S-category workers only while
    ''' their annual PERC accumulation is still zero. Once any perception has accumulated for the
    ''' year, the fee stops.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always resets 58B to 0 first, so a non-captured entry ends at 0 rather than keeping an
    ''' earlier total.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then
                    .Item("58B").Total = .Item("58B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

End Class
