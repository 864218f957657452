' Computes deduction concepts 52 through 68 for one worker and one period by reading and writing
' entries in the concept collection passed to each method; none of the functions sets a return
' value. In each method a captured entry (Capturado) takes its Cap1 or Cap2 value instead of the
' formula. Some methods depend on totals written earlier: 55 reads 52, 66 reads 56, and 54 copies
' 42, so those concepts must be computed first. Rates and amounts come from the shared gPARAMS02
' settings and the global tables dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES and
' gdtDESCUENTOsINFONAVIT. Each method catches any exception, shows it in a message box and returns
' without rethrowing, leaving whatever totals had already been written.
Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds concept 52 as the sum of five parts. Each part is a percentage rate from the dated
    ''' dbPORCIMSS row, applied to the integrated daily salary, or to a capped multiple of
    ''' SueldoBase, and multiplied by a day count derived from the period's day concepts.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                           ) 'Implements I_FORMULARIO.d_52_Imss


        Try

            Dim oCC As CLS_COLLECTION_CONCEPTOS
            Dim oPER As CLS_PERIODO
            Dim oTR As CLS_TRABAJADORc
            Dim sWhere As String
            Dim oManuales As CLS_COLLECTION_CONCEPTOS

            Dim drs As DataRow()
            Dim dr As DataRow

            Dim dblCPT As Double
            Dim dblPDT As Double
            Dim dblCRPT As Double
            Dim dblIVT As Double
            Dim dblCVT As Double
            Dim intCVST As Integer
            Dim intIVST As Integer
            Dim SueldoBase As Double
            Dim Rt1 As Double
            Dim Rt2 As Double
            Dim Rt3 As Double

            Dim Rt4 As Double

            Dim Rt5 As Double
            Dim Rt6 As Double


            oCC = mCONCEPTOS
            oPER = mPERIODO
            oTR = mTRABAJADOR
            oManuales = mANUALES

            ' SueldoBase is the daily UMA when concept 52 has AplicaUma = "SI", and the daily
            ' minimum wage otherwise. It sets the threshold for the first part and the caps for
            ' the last two.
            SueldoBase = IIf(oCC.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Rt4 = IIf(oCC.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim dblVM1 As Double
            Dim dblVM2 As Double
            Dim dblVM3 As Double
            Dim dblVM4 As Double
            Dim dblVM5 As Double
            Dim dblVM6 As Double
            Dim dblVM7 As Double
            Dim dblVM8 As Double
            Dim dblVM9 As Double
            Dim dblVM10 As Double
            'se agrego el dia ausentismo 02-01-2024
            Dim ND As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim DAusM As Integer = oManuales.Item("DAUS").AcumuladoMensual


            DAusM = DAusM - (oManuales.Item("DINCAP").AcumuladoMensual + oManuales.Item("DIASM").AcumuladoMensual + oManuales.Item("DIAST").AcumuladoMensual)

            Dim Semana As Integer = 0
            If Semana >= 7 Then
                DAusM = DAusM - 7
            Else
                DAusM = 0
            End If


            ' DAus is absence days minus incapacity, DIASM and DIAST days, so it can go negative.
            ' For example, DAUS 3 and DINCAP 1 give 2. Only TotalDAus is clamped at zero; DAus is
            ' used unclamped below.
            Dim DAus As Integer = oCC.Item("DAUS").Total
            DAus = DAus - (oCC.Item("DINCAP").Total + oCC.Item("DIASM").Total + oCC.Item("DIAST").Total)
            Dim TotalDAus = DAusM + DAus

            TotalDAus = IIf(TotalDAus < 0, 0, TotalDAus)

            ' dblVM10 is the covered-day count: worked, pending, vacation and separation days.
            ' CInt rounds half to even, so 15.5 becomes 16 and 14.5 becomes 14.
            dblVM10 = CInt(oCC.Item("DVIG").Total + oCC.Item("DPEND").Total + oCC.Item("DVAC").Total + oCC.Item("SEPD").Total + oCC.Item("DVAA").Total + oCC.Item("SEPVA").Total)

            Dim dblVM12 As Double = 0
            ' Adds one day only when all of these hold: the month has 31 days, the period category
            ' starts with Q or M, the period ends the month, the worker's CategoriaFactor is "C",
            ' and PagoConfianza is on.
            If ND = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And oTR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                dblVM12 = 1
            End If


            Dim c As CLS_CONCEPTO = mCONCEPTOS.Item("52")


            dblVM10 = dblVM10 + dblVM12


            ' VM3, VM4 and VM5 equal covered days minus incapacity, DIASM and DIAST days. VM6 and
            ' VM7 also subtract DAus. Example: VM10 16 and DINCAP 2 give VM3 14; with DAus 1, VM6
            ' is 13. Each is clamped at zero.
            dblVM3 = CInt(dblVM10 - (oCC.Item("DINCAP").Total + oCC.Item("DIASM").Total + oCC.Item("DIAST").Total))

            dblVM3 = IIf(dblVM3 < 0, 0, dblVM3)
            dblVM4 = CInt(dblVM10 - (oCC.Item("DINCAP").Total + oCC.Item("DIASM").Total + oCC.Item("DIAST").Total))

            dblVM4 = IIf(dblVM4 < 0, 0, dblVM4)
            dblVM5 = CInt(dblVM10 - (oCC.Item("DINCAP").Total + oCC.Item("DIASM").Total + oCC.Item("DIAST").Total))

            dblVM5 = IIf(dblVM5 < 0, 0, dblVM5)
            dblVM6 = CInt(dblVM10 - DAus - (oCC.Item("DINCAP").Total + oCC.Item("DIASM").Total + oCC.Item("DIAST").Total))

            dblVM6 = IIf(dblVM6 < 0, 0, dblVM6)
            dblVM7 = CInt(dblVM10 - DAus - (oCC.Item("DINCAP").Total + oCC.Item("DIASM").Total + oCC.Item("DIAST").Total))
            dblVM7 = IIf(dblVM7 < 0, 0, dblVM7)

            ' A captured 52 copies Cap1 and skips the whole formula, including the low-salary
            ' transfer to CUOO below.
            If c.Capturado Then
                oCC.Item("52").Total = c.Cap1
            Else

                Rt1 = ((oCC.Item("DVAC").Total + oCC.Item("DVAA").Total + oCC.Item("SEPVA").Total) * oCC.Item("21").Total + oCC.Item("30").Total) / 365

                Rt2 = (oCC.Item("10").Total + oCC.Item("19").Total + oCC.Item("18").Total + oCC.Item("17").Total + oCC.Item("45").Total) / dblVM10
                ' Rt5, the integrated daily salary, is the base for the first three parts.
                Rt5 = oTR.SueldoIntegrado

                ' The rate row is chosen by the period end date. The latest FECHA on or before
                ' that date wins, so recalculating an old period uses that period's rates.
                sWhere = "FECHA<=#" & oPER.FechaFinal.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#"
                drs = dbPORCIMSS.Select(sWhere, "FECHA DESC")
                ' When no rate row is dated on or before the period end, every rate stays 0 and
                ' all five parts come out 0.
                If drs.Length > 0 Then
                    dr = drs(0)

                    ' Null columns default to 0. cvst and ivst are multiples of SueldoBase used as
                    ' salary caps below, and they are held as Integer.
                    dblCPT = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                    dblPDT = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                    dblCRPT = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                    dblIVT = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                    dblCVT = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                    intCVST = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                    intIVST = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)

                End If

                ' Only the salary above three times SueldoBase is charged here. Example: Rt5 500,
                ' SueldoBase 100, cpt 1.1, VM3 15 gives (500 − 300) × 0.011 × 15 = 33. A salary
                ' below 300 gives a negative value, which is clamped to 0.
                Rt1 = (Rt5 - SueldoBase * 3) * (dblCPT / 100) * dblVM3
                If Rt1 < 0 Then Rt1 = 0
                ' The pdt and crpt parts, Rt2 and Rt3, apply their rates to the full Rt5 with no
                ' cap.
                Rt2 = Rt5 * (dblPDT / 100) * dblVM4

                Rt3 = Rt5 * (dblCRPT / 100) * dblVM5

                '*****************************    INVALIDEZ Y VIDA
                If oTR.SueldoIntegrado >= intIVST * SueldoBase Then
                    Rt6 = SueldoBase * intIVST * (dblIVT / 100) * dblVM6
                Else
                    '*********si no 
                    Rt6 = oTR.SueldoIntegrado * (dblIVT / 100) * dblVM6
                End If

                '*****************************    VEJEZ
                If oTR.SueldoIntegrado >= intCVST * SueldoBase Then
                    Rt4 = SueldoBase * intCVST * (dblCVT / 100) * dblVM7
                Else
                    '**************si no 
                    Rt4 = oTR.SueldoIntegrado * (dblCVT / 100) * dblVM7
                End If

                If Rt1 < 0 Then Rt1 = 0


                ' Total is cpt + pdt + crpt + ivt + cvt parts.
                oCC.Item("52").Total = Rt1 + Rt2 + Rt3 + Rt6 + Rt4

                ' The threshold always uses the minimum wage times 1.0452, whatever AplicaUma
                ' says; a minimum of 100 gives 104.52. Below it, 52 and 52A are zeroed and the
                ' computed amount is moved to CUOO instead.
                If oTR.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then

                    oCC.Item("52").Total = 0
                    oCC.Item("52A").Total = 0
                    oCC.Item("CUOO").Total = Rt1 + Rt2 + Rt3 + Rt6 + Rt4
                End If

            End If

        Catch ex As Exception
            ' The error is only shown. Concept totals set before the failure stay as written, and
            ' the caller is not told.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' A captured 53A copies Cap1; otherwise its Total is left untouched. Exento and Gravado are
    ''' zeroed in both cases.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                            ) 'Implements I_FORMULARIO.d_53A_CUOTA_SIND_EXTRAORD_

        Try


            Dim oCCNoms As CLS_COLLECTION_CONCEPTOS

            oCCNoms = mCONCEPTOS


            If oCCNoms.Item("53A").Capturado Then
                oCCNoms.Item("53A").Total = oCCNoms.Item("53A").Cap1
            End If

            oCCNoms.Item("53A").Exento = 0
            oCCNoms.Item("53A").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Unlike the neighbouring methods, this one takes mSALDOS before mANUALES and has no overtime
    ''' parameter, so callers must pass arguments in this order.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                     ) 'Implements I_FORMULARIO.d_54_FONDO_AHORRO_

        Try


            Dim oCCNoms As CLS_COLLECTION_CONCEPTOS
            Dim oPer As CLS_PERIODO

            oCCNoms = mCONCEPTOS
            oPer = mPERIODO


            If oCCNoms.Item("54").Capturado Then
                oCCNoms.Item("54").Total = oCCNoms.Item("54").Cap1
                oCCNoms.Item("54A").Total = oCCNoms.Item("54").Cap1
            Else

                If oCCNoms.Item("54").Capturado Then
                    oCCNoms.Item("54").Total = oCCNoms.Item("54").Cap1
                    oCCNoms.Item("54A").Total = oCCNoms.Item("54").Cap1
                Else


                    ' Without a capture, 54 and 54A both mirror the current total of concept 42,
                    ' so 42 must be computed earlier in the run.
                    oCCNoms.Item("54").Total = oCCNoms.Item("42").Total
                    oCCNoms.Item("54A").Total = oCCNoms.Item("42").Total
                    ' Saldo is copied only when mSALDOS holds an entry for the key; otherwise the
                    ' concept keeps its previous Saldo.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        oCCNoms.Item("54").Saldo = mSALDOS.Item("54").Saldo
                    End If

                    If mSALDOS.Item("54A") IsNot Nothing Then
                        oCCNoms.Item("54A").Saldo = mSALDOS.Item("54A").Saldo
                    End If

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Without a capture, the shared CalculaPensionAlimenticia computes 55. It receives the worker
    ''' and period keys, the PERC total, a base of 51 + 51B + 51C, the 51A and 52 totals, six zeros
    ''' and the NOGR total. Concept 52 must therefore already be computed.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_55_PENSION_ALIMENTICIA_


        Try
            Dim oTR As CLS_TRABAJADORc
            Dim oCC As CLS_COLLECTION_CONCEPTOS
            Dim oPer As CLS_PERIODO
            Dim dblBase1 As Double

            oTR = mTRABAJADOR
            oCC = mCONCEPTOS
            oPer = mPERIODO


            If oCC.Item("55").Capturado Then
                oCC.Item("55").Total = oCC.Item("55").Cap1
            Else

                dblBase1 = oCC.Item("51").Total + oCC.Item("51B").Total + oCC.Item("51C").Total
                ' The worker's basic kardex is loaded right before the shared calculation is
                ' called.
                oTR.LoadKardexBasico()

                oCC.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(oTR.ClaveCompania, oTR.Clave, oPer.TipoNomina, oPer.Clave, oCC.Item("PERC").Total, dblBase1, oCC.Item("51A").Total, oCC.Item("52").Total, 0, 0, 0, 0, 0, 0, oCC.Item("NOGR").Total)

            End If


        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 56 for credit types 1 to 4 as a daily charge times a day count. Any other
    ''' TipoCredito leaves Total unchanged, and Tipo_mov_infonavit = 1 forces it to 0.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                            ) 'Implements I_FORMULARIO.d_56_CreditoInfonavit


        Dim oPER As CLS_PERIODO
        Dim oCC As CLS_COLLECTION_CONCEPTOS
        Dim c As CLS_CONCEPTO
        Dim oManuales As CLS_COLLECTION_CONCEPTOS
        Dim oTR As CLS_TRABAJADORc

        Dim dblBase As Double
        Dim dblDias As Double
        Dim dblSBC As Double
        Dim dblPorcentajeCredito As Double = 0

        Dim sWhere As String
        Dim foundRows() As DataRow
        Dim Nd As Double
        Dim CD As Double
        Try

            oPER = mPERIODO
            oCC = mCONCEPTOS
            oManuales = mANUALES
            oTR = mTRABAJADOR

            Nd = DateTime.DaysInMonth(oPER.FechaInicial.Year, oPER.FechaInicial.Month)


            Dim f As Double
            Dim fdt() As DataRow
            Dim DPAdd As Integer = 0

            ' Same extra-day rule as concept 52: a 31-day month, category Q or M, month end,
            ' CategoriaFactor "C" and PagoConfianza. The extra day is added only in the
            ' non-proportional day count.
            If Nd = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And oTR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                DPAdd = 1
            End If

            c = mCONCEPTOS.Item("56")

            If c.Capturado Then
                c.Total = c.Cap1
            Else

                'sin capturar y tiene infonavit
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then


                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        Dim t As Integer
                        ' Proportional credits start from DiasCalculoInfonavit and subtract one
                        ' day per absence row (types F, O, P, R, S) and per incapacity row (types
                        ' I, M, T). Only rows dated from the credit start through the period end
                        ' count. Example: 30 days, 2 absences and 1 incapacity give 27. The result
                        ' is clamped at zero.
                        If mTRABAJADOR.InfonavitProporcional Then
                            dblDias = mTRABAJADOR.DiasCalculoInfonavit
                            '########################################################
                            'se hace una busqueda en las tablas de faltas si existen
                            'faltas despues del inicio de credito de infonavit
                            '########################################################
                            sWhere = "(cve146='" & oTR.Clave.Trim & "') and (fha194>='" & Format(oTR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(oPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            foundRows = gdtFALTAS.Select(sWhere)
                            t = foundRows.Length
                            sWhere = "(CLAVE_TRABAJADOR='" & oTR.Clave.Trim & "') and (FECHA>='" & Format(oTR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(oPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            foundRows = gdtINCAPACIDADES.Select(sWhere)
                            t = t + foundRows.Length
                            dblDias = dblDias - t

                            If dblDias <= 0 Then
                                dblDias = 0
                            End If


                        Else
                            ' Non-proportional credits count the period's paid, vacation, pending
                            ' and separation day concepts, plus the extra month-end day when it
                            ' applies.
                            dblDias = oCC.Item("DNOM").Total + oCC.Item("DVAC").Total + oCC.Item("DIASC").Total + oCC.Item("DPEND").Total + oCC.Item("SEPD").Total + oCC.Item("DVAA").Total + oCC.Item("SEPVA").Total
                            dblDias = dblDias + DPAdd
                        End If

                        ' Types 1 and 4 charge a percentage. For credits granted on or before
                        ' 30/1/1998, the salary expressed in multiples of CD selects the row where
                        ' Rango_inferior < SBC ≤ Rango_superior. A ValorCredito of 20, 25 or 30
                        ' then picks that column; any other value is used as the percentage
                        ' itself. If no row matches, the percentage stays 0.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then '% porcentajes     fijos              inicio
                            If (mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998")) Then

                                CD = IIf(oCC.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                                dblSBC = mTRABAJADOR.SueldoIntegrado / CD

                                foundRows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dblSBC & " AND Rango_superior >= " & dblSBC)

                                If foundRows.Length > 0 Then

                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        dblPorcentajeCredito = foundRows(0).Item("20%")

                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        dblPorcentajeCredito = foundRows(0).Item("25%")

                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        dblPorcentajeCredito = foundRows(0).Item("30%")

                                    Else
                                        dblPorcentajeCredito = mTRABAJADOR.ValorCredito

                                    End If


                                End If

                            Else

                                dblPorcentajeCredito = mTRABAJADOR.ValorCredito

                            End If

                            ' Example: percentage 20, integrated salary 400 and 15 days give 20 ×
                            ' 6000 / 100 = 1200.
                            c.Total = ((dblPorcentajeCredito * (mTRABAJADOR.SueldoIntegrado * dblDias)) / 100)
                            dblBase = mTRABAJADOR.SueldoIntegrado * Nd * (dblPorcentajeCredito / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 treats ValorCredito as a 30-day amount charged per day.
                            ' Example: 900 / 30 × 15 days = 450.
                            c.Total = (mTRABAJADOR.ValorCredito / 30) * dblDias
                            dblBase = mTRABAJADOR.ValorCredito

                            dblBase = dblBase / 30 * Nd
                            '18-02-2022
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            dblBase = IIf(oCC.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Type 3 charges ValorCredito times the UMA or minimum wage, times 2,
                            ' spread over the bimester's days. Example: base 100, ValorCredito 15,
                            ' Dias_Bim 61 and 15 days give 3000 / 61 × 15 ≈ 737.70.
                            c.Total = (dblBase * mTRABAJADOR.ValorCredito * 2 / oPER.Dias_Bim) * dblDias
                            dblBase = dblBase * mTRABAJADOR.ValorCredito
                            dblBase = dblBase / 30 * Nd
                        End If

                    End If

                Else
                    c.Total = 0
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Only a captured 56A sets its Total, from Cap1; otherwise the existing value is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               ) 'Implements I_FORMULARIO.d_56A_AJUSTE_INFONAVIT_

        Try

            Dim oCCNoms As CLS_COLLECTION_CONCEPTOS

            oCCNoms = mCONCEPTOS


            If oCCNoms.Item("56A").Capturado Then
                oCCNoms.Item("56A").Total = oCCNoms.Item("56A").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58 is either a fixed amount or a percentage of pay. If neither setting is above zero
    ''' and nothing is captured, Total keeps its previous value.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_58_CUOTA_SINDICAL_

        Try

            Dim oCC As CLS_COLLECTION_CONCEPTOS
            Dim oPer As CLS_PERIODO
            Dim oTR As CLS_TRABAJADORc
            Dim oManuales As CLS_COLLECTION_CONCEPTOS

            Dim Dias As Double
            oCC = mCONCEPTOS
            oPer = mPERIODO
            oTR = mTRABAJADOR
            oManuales = mANUALES

            If oCC.Item("58").Capturado Then
                oCC.Item("58").Total = oCC.Item("58").Cap1
            Else

                If gPARAMS02.CuotaSindicalMonto > 0 Then
                    oCC.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If

                ' When a percentage is set, it overwrites any fixed amount. The percentage is
                ' applied as a plain factor with no division by 100. Example: days 15, daily
                ' salary 300 and factor 0.01 give 45.
                If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                    Dias = oCC.Item("DVIG").Total + oCC.Item("SEPD").Total - oCC.Item("DAUS").Total
                    oCC.Item("58").Total = Dias * oTR.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 59 is first reset to 0, so only captured workers are charged. Cap1 is taken as an
    ''' amount; if it is zero, Cap2 counts meals priced at gPARAMS02.Alimentos, so Cap2 10 at 25
    ''' gives 250.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_59_COMEDOREMPLEADOS_

        Try

            Dim oCC As CLS_COLLECTION_CONCEPTOS
            Dim oPer As CLS_PERIODO
            Dim oTR As CLS_TRABAJADORc
            Dim Dias As Double

            oCC = mCONCEPTOS
            oTR = mTRABAJADOR
            oPer = mPERIODO


            oCC.Item("59").Total = 0

            If oCC.Item("59").Capturado Then
                If oCC.Item("59").Cap1 <> 0 Then
                    oCC.Item("59").Total = oCC.Item("59").Cap1
                ElseIf oCC.Item("59").Cap2 <> 0 Then
                    oCC.Item("59").Total = oCC.Item("59").Cap2 * gPARAMS02.Alimentos

                Else
                    oCC.Item("59").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' After the reset, a captured 60A takes Cap1. Otherwise CategoriaFactor "S" gets the union
    ''' amount and every other category gets the confianza amount.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_60A_SEGURO_VIDA_

        Try

            Dim oCC As CLS_COLLECTION_CONCEPTOS
            Dim oTR As CLS_TRABAJADORc

            oCC = mCONCEPTOS
            oTR = mTRABAJADOR

            oCC.Item("60A").Total = 0
            If oCC.Item("60A").Capturado Then
                oCC.Item("60A").Total = oCC.Item("60A").Cap1
            Else
                If oTR.CategoriaFactor = "S" Then
                    oCC.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                Else
                    oCC.Item("60A").Total = gPARAMS02.SeguroVidaConfianza
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 is a number of days paid at the daily salary, so 2 days at 300 give 600;
    ''' otherwise Cap2 is a plain amount. A non-captured 61 keeps its previous Total.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_61_ANTICIPO_SUELDO_

        Try
            Dim oTR As CLS_TRABAJADORc
            Dim oCC As CLS_COLLECTION_CONCEPTOS
            oTR = mTRABAJADOR
            oCC = mCONCEPTOS

            If oCC.Item("61").Capturado Then
                If oCC.Item("61").Cap1 <> 0 Then
                    oCC.Item("61").Total = oTR.SueldoDiario * oCC.Item("61").Cap1
                ElseIf oCC.Item("61").Cap2 <> 0 Then
                    oCC.Item("61").Total = oCC.Item("61").Cap2
                Else
                    oCC.Item("61").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 63 sets its Total, from Cap1.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_63_PRES_CAJA_AHORRO_
        Try

            Dim oCC As CLS_COLLECTION_CONCEPTOS

            oCC = mCONCEPTOS

            If oCC.Item("63").Capturado Then
                oCC.Item("63").Total = oCC.Item("63").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try

    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_65_OTRAS_DEDUCCIONES_

        Try
            Dim oCC As CLS_COLLECTION_CONCEPTOS

            oCC = mCONCEPTOS


            If oCC.Item("65").Capturado Then
                ' Cap1 is divided by the daily salary and multiplied back. With a nonzero salary
                ' the Total therefore equals Cap1 up to floating-point rounding.
                Dim nDias As Double = oCC.Item("65").Cap1 / mTRABAJADOR.SueldoDiario
                oCC.Item("65").Total = nDias * mTRABAJADOR.SueldoDiario
            End If


        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 66 applies only when concept 56 already has a nonzero total for this run. Otherwise
    ''' it is zeroed.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_66_SEGURO_VIVIENDA_


        Try

            Dim oTR As CLS_TRABAJADORc
            Dim oPER As CLS_PERIODO
            Dim oCC As CLS_COLLECTION_CONCEPTOS
            Dim oManuales As CLS_COLLECTION_CONCEPTOS

            oTR = mTRABAJADOR
            oPER = mPERIODO
            oCC = mCONCEPTOS
            oManuales = mANUALES

            If oCC.Item("56").Total <> 0 Then

                If oCC.Item("66").Capturado Then
                    oCC.Item("66").Total = oCC.Item("66").Cap1
                Else
                    ' The policy amount is spread evenly across the bimester, and the last period
                    ' charges whatever remains. Example: policy 15 over 4 periods gives 3.75 each;
                    ' at bimester end with 11.25 accumulated the charge is 3.75. Once the
                    ' accumulated amount reaches the policy, the charge is 0.
                    If oManuales.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If oPER.IsBimestreFin Then
                            oCC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - oManuales.Item("66").AcumuladoBimestral
                        Else
                            oCC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / oPER.PeriodosBimestre
                        End If
                    Else
                        oCC.Item("66").Total = 0
                    End If
                End If
            Else
                oCC.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 68 sets its Total, from Cap1.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_68_RESPONSABILIDADES_

        Try


            Dim oCC As CLS_COLLECTION_CONCEPTOS

            oCC = mCONCEPTOS


            If oCC.Item("68").Capturado Then
                oCC.Item("68").Total = oCC.Item("68").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function
End Class
