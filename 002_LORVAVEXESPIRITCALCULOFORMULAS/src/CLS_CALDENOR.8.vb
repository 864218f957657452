
' Computes payroll deduction concepts for one worker in one period. Each method reads and writes
' entries of the shared concept collection, keyed by codes such as "51J", "52" or "55". Most
' methods follow one pattern: a concept flagged CAPTURADO takes its TOTAL from the captured CAP1
' value, otherwise it keeps its TOTAL or derives it from other concepts. Several results read
' concepts that other methods fill ("01A", "51J", "45", "42", "52", "53"), so the order of calls
' matters. Each method catches its own errors and shows them in a message box, leaving the
' collection as far as it got.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_PROCESO

Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO

    ' FORMULARIO CUN

    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture, TOTAL is not touched, so any value set earlier in the run
                ' survives; the exempt and taxable parts are cleared either way.
                If .Item("51E").CAPTURADO Then .Item("51E").TOTAL = .Item("51E").CAP1
                .Item("51E").EXENTO = 0
                .Item("51E").GRAVADO = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                            ' Reads the honorarium total "01A", so that concept must already be
                            ' computed when this runs.
                            Dim P_TOTAL_HONORARIOS As Double = mCONCEPTOS.Item("01A").TOTAL
                            ' Flat ten percent of honorarium income, for example 5,000 gives 500.
                            ' Unlike the neighbouring methods, there is no capture check and
                            ' EXENTO and GRAVADO are left as they were.
                            Dim ISR_HONORARIOS As Double = P_TOTAL_HONORARIOS * 0.1
                            mCONCEPTOS.Item("51G").TOTAL = ISR_HONORARIOS
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same capture pattern as "51E": only a captured amount replaces TOTAL.
                If .Item("51H").CAPTURADO Then .Item("51H").TOTAL = .Item("51H").CAP1
                .Item("51H").EXENTO = 0
                .Item("51H").GRAVADO = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same capture pattern: only a captured amount replaces TOTAL, and the tax split
                ' is zeroed.
                If .Item("51I").CAPTURADO Then .Item("51I").TOTAL = .Item("51I").CAP1
                .Item("51I").EXENTO = 0
                .Item("51I").GRAVADO = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").CAPTURADO Then
                    .Item("51J").TOTAL = .Item("51J").CAP1
                Else
                    ' Without a capture, the VAT caused is sixteen percent of "01A", stored as a
                    ' negative figure. For example, "01A" = 1,000 gives -160.
                    .Item("51J").TOTAL = .Item("01A").TOTAL * 0.16 * (-1)
                End If
                .Item("51J").EXENTO = 0
                .Item("51J").GRAVADO = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").CAPTURADO Then
                    .Item("51F").TOTAL = .Item("51F").CAP1
                Else
                    ' Flips the sign of two thirds of "51J", so d_51J must run first. Continuing
                    ' the example, -160 / 3 * 2 * -1 is about 106.67, a positive retention.
                    .Item("51F").TOTAL = .Item("51J").TOTAL / 3 * 2 * (-1)
                End If
                .Item("51F").EXENTO = 0
                .Item("51F").GRAVADO = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            Dim diasSal As Integer
                            Dim DiasDelMes As Integer
                            Dim DiasImss As Integer
                            Dim DiasDecimos As Integer
                            Dim Exen As Integer
                            Dim diasStotales As Integer

                            ' Both daily bases take the daily UMA from the global parameters; only
                            ' smgdia feeds the thresholds below.
                            Dim smgdia As Double = gPARAMS02.UMA_Diario
                            Dim smgdf As Double = gPARAMS02.UMA_Diario
                            ' Number of days in the month where the period starts, for example 31
                            ' for a January start. It is used only in the extra-day test below.
                            Dim dt As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim diasPeriodo As Integer

                            diasSal = .Item("DAUS").AcumuladoMensual
                            diasSal = diasSal - (.Item("DINCAP").AcumuladoMensual + .Item("DIASM").AcumuladoMensual + .Item("DIAST").AcumuladoMensual)

                            If diasPeriodo >= 7 Then diasSal = diasSal - 7 Else diasSal = 0

                            ' Period days are the "DAUS" total minus incapacity-type days
                            ' ("DINCAP", "DIASM", "DIAST"). For example, 15 - 2 gives 13.
                            DiasDelMes = mCONCEPTOS.Item("DAUS").Total

                            DiasDelMes = DiasDelMes - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                            diasStotales = diasSal + DiasDelMes

                            diasStotales = IIf(diasStotales < 0, 0, diasStotales)

                            ' Days on which contributions accrue are the sum of "DVIG" and
                            ' "DPEND".
                            DiasImss = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total

                            Dim sdconfianza As Integer = 0

                            ' One extra contribution day is granted only when all of these hold:
                            ' the month has 31 days, the period category starts with "Q" or "M",
                            ' the period closes the month, the worker's CategoriaFactor is "C",
                            ' and the PagoConfianza parameter is on.
                            If dt = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                sdconfianza = 1
                            End If

                            Dim IMSS As CLS_CONCEPTO = mCONCEPTOS.Item("52")

                            DiasImss = DiasImss + sdconfianza

                            ' Each branch starts from the contribution days minus the same absence
                            ' days. The last two branches also subtract the period days. Example:
                            ' DVIG 15 plus 1 extra day gives 16, and DINCAP 2 gives 14 for the
                            ' first three branches. With period days 13, the last two get 16 - 13
                            ' - 2 = 1.
                            Dim diasEnfMat As Integer = DiasImss - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                            Dim rt As Integer = DiasImss - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                            Dim invalvida As Integer = DiasImss - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                            Dim guarderia As Integer = DiasImss - DiasDelMes - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                            Dim ct As Integer = DiasImss - DiasDelMes - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                            ' Negative day counts are floored at zero, so no branch can produce a
                            ' negative fee.
                            diasEnfMat = IIf(diasEnfMat < 0, 0, diasEnfMat)
                            rt = IIf(rt < 0, 0, rt)
                            invalvida = IIf(invalvida < 0, 0, invalvida)
                            guarderia = IIf(guarderia < 0, 0, guarderia)
                            ct = IIf(ct < 0, 0, ct)

                            ' With a capture, the first nonzero of CAP1, CAP2 or CAP3 becomes
                            ' TOTAL, and 0 is used when all three are zero. Only a CAP1 amount is
                            ' also added into "DNOM".
                            If IMSS.CAPTURADO Then
                                If IMSS.CAP1 <> 0 Then
                                    IMSS.TOTAL = IMSS.CAP1
                                    mCONCEPTOS("DNOM").TOTAL += IMSS.CAP1

                                ElseIf IMSS.CAP2 <> 0 Then
                                    IMSS.TOTAL = IMSS.CAP2
                                ElseIf IMSS.CAP3 <> 0 Then
                                    IMSS.TOTAL = IMSS.CAP3
                                Else
                                    IMSS.TOTAL = 0
                                End If
                            Else
                                ' Workers whose daily wage is below 1.0452 times the DF minimum
                                ' wage get no computed contribution. "52A" is left untouched in
                                ' that case.
                                If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                                    mCONCEPTOS.Item("52").TOTAL = 0
                                Else

                                    Dim cva As Double = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                                    Dim div As Double = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / DiasImss

                                    ' The worker's integrated daily wage is the base for every
                                    ' branch fee.
                                    Dim SBC As Double = mTRABAJADOR.SueldoIntegrado

                                    Dim em, pd, gm, ra As Double
                                    Dim cv As Double
                                    Dim smin, smin_ As Integer

                                    ' Takes the rate row with the latest FECHA not later than the
                                    ' current moment. If no row matches, every rate and cap stays
                                    ' zero and the computed total is zero.
                                    Dim rpt As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                                    If rpt.Length > 0 Then
                                        Dim r As DataRow = rpt(0)
                                        ' Null columns fall back to zero. The two cap multiples
                                        ' are held as Integer, so the retrieved values are
                                        ' converted to whole numbers.
                                        em = IIf(Not IsDBNull(r.Item("cpt")), r.Item("cpt"), 0)
                                        pd = IIf(Not IsDBNull(r.Item("pdt")), r.Item("pdt"), 0)
                                        gm = IIf(Not IsDBNull(r.Item("crpt")), r.Item("crpt"), 0)
                                        ra = IIf(Not IsDBNull(r.Item("ivt")), r.Item("ivt"), 0)
                                        cv = IIf(Not IsDBNull(r.Item("cvt")), r.Item("cvt"), 0)
                                        smin = IIf(Not IsDBNull(r.Item("cvst")), r.Item("cvst"), 0)
                                        smin_ = IIf(Not IsDBNull(r.Item("ivst")), r.Item("ivst"), 0)
                                    End If

                                    ' The first branch charges only the part of the wage above
                                    ' three UMA. Example: SBC 500, UMA 100, rate 1.1, 14 days
                                    ' gives (500 - 300) * 0.011 * 14 = 30.8. A wage under three
                                    ' UMA gives a negative product, which is clamped to zero.
                                    Dim mp1 As Double = ((SBC) - (smgdia * 3)) * (em / 100) * (diasEnfMat)
                                    If mp1 < 0 Then mp1 = 0
                                    ' These two branches apply their rates to the full integrated
                                    ' wage for their day counts.
                                    Dim mp2 As Double = SBC * (pd / 100) * (rt)
                                    Dim mp3 As Double = SBC * (gm / 100) * (invalvida)
                                    Dim mp4, mp5 As Double
                                    ' Both of these branches cap the base at a multiple of the
                                    ' UMA. For example, with a multiple of 25 and UMA 100 the cap
                                    ' is 2,500, so an integrated wage of 3,000 is charged as
                                    ' 2,500, while a wage of 2,000 is charged as is.
                                    If mTRABAJADOR.SueldoIntegrado >= smin_ * smgdia Then mp4 = smgdia * smin_ * (ra / 100) * guarderia Else mp4 = mTRABAJADOR.SueldoIntegrado * (ra / 100) * guarderia
                                    If mTRABAJADOR.SueldoIntegrado >= smin * smgdia Then mp5 = smgdia * smin * (cv / 100) * ct Else mp5 = mTRABAJADOR.SueldoIntegrado * (cv / 100) * ct

                                    If mp1 < 0 Then mp1 = 0

                                    ' The total is the sum of all five branches. The last two are
                                    ' also written to "52A", which d_52A later keeps unless it is
                                    ' captured.
                                    mCONCEPTOS.Item("52").TOTAL = mp1 + mp2 + mp3 + mp4 + mp5
                                    mCONCEPTOS.Item("52A").TOTAL = mp4 + mp5
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When not captured, the "52A" value written by d_52_Imss stays as TOTAL.
                If .Item("52A").CAPTURADO Then .Item("52A").TOTAL = .Item("52A").CAP1
                .Item("52A").EXENTO = 0
                .Item("52A").GRAVADO = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same capture-only pattern: the refund has a TOTAL only when captured or set
                ' elsewhere.
                If .Item("52D").CAPTURADO Then .Item("52D").TOTAL = .Item("52D").CAP1
                .Item("52D").EXENTO = 0
                .Item("52D").GRAVADO = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This method takes only worker, period and concepts, unlike the six-parameter methods above.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' A captured amount is written to both "53" and "45", so later readers of
                        ' "45" see the captured figure. Otherwise "53" mirrors "45".
                        If mCONCEPTOS.Item("53").CAPTURADO Then
                            mCONCEPTOS.Item("53").TOTAL = mCONCEPTOS.Item("53").CAP1
                            mCONCEPTOS.Item("45").TOTAL = mCONCEPTOS.Item("53").CAP1
                        Else
                            mCONCEPTOS.Item("53").TOTAL = mCONCEPTOS.Item("45").TOTAL
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same capture-only pattern, with the tax split zeroed.
                If .Item("53A").CAPTURADO Then .Item("53A").TOTAL = .Item("53A").CAP1
                .Item("53A").EXENTO = 0
                .Item("53A").GRAVADO = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' Only a captured amount sets TOTAL; nothing is derived and the tax split
                        ' is not reset.
                        If mCONCEPTOS.Item("53B").CAPTURADO Then mCONCEPTOS.Item("53B").TOTAL = mCONCEPTOS.Item("53B").CAP1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' Same capture-only rule as "53B".
                        If mCONCEPTOS.Item("53C").CAPTURADO Then mCONCEPTOS.Item("53C").TOTAL = mCONCEPTOS.Item("53C").CAP1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' A capture takes precedence over the derived rule below.
                        If mCONCEPTOS.Item("53D").CAPTURADO Then
                            mCONCEPTOS.Item("53D").TOTAL = mCONCEPTOS.Item("53D").CAP1
                        ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And .IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                            ' One tenth of a percent of "53", for example 2,000 gives 2, so d_53
                            ' must have run first.
                            mCONCEPTOS.Item("53D").TOTAL = mCONCEPTOS.Item("53").TOTAL * 0.001
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The parameter order differs from the six-parameter methods: saldos come before anuales.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").CAPTURADO Then
                        ' A capture with CAP1 equal to zero leaves both "54" and its mirror "54A"
                        ' unchanged.
                        If mCONCEPTOS.Item("54").CAP1 <> 0 Then
                            mCONCEPTOS.Item("54").TOTAL = mCONCEPTOS.Item("54").CAP1
                            mCONCEPTOS.Item("54A").TOTAL = mCONCEPTOS.Item("54").CAP1
                        End If
                    Else
                        ' Without a capture, both the deduction and "54A" copy "42".
                        mCONCEPTOS.Item("54").TOTAL = mCONCEPTOS.Item("42").TOTAL
                        mCONCEPTOS.Item("54A").TOTAL = mCONCEPTOS.Item("42").TOTAL
                        ' For lot payroll type 6, that copy is overridden with zero.
                        If .TipoNomina = TiposdeNomina.NominaLote_6 Then
                            mCONCEPTOS.Item("54").TOTAL = 0
                            mCONCEPTOS.Item("54A").TOTAL = 0
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' Only a captured advance sets TOTAL.
                        If mCONCEPTOS.Item("54D").CAPTURADO Then mCONCEPTOS.Item("54D").TOTAL = mCONCEPTOS.Item("54D").CAP1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").CAPTURADO Then
                            mCONCEPTOS.Item("55").TOTAL = mCONCEPTOS.Item("55").CAP1
                        Else 'PENSIOND DE LEY
                            ' The base for the legal pension sums "51", "51B" and "51C", so those
                            ' must be computed before this runs.
                            Dim PercBase As Double = mCONCEPTOS.Item("51").TOTAL + mCONCEPTOS.Item("51B").TOTAL + mCONCEPTOS.Item("51C").TOTAL
                            ' Loads the worker's basic kardex before the pension calculation.
                            mTRABAJADOR.LoadKardexBasico()
                            ' The shared calculation receives company, worker, payroll type as
                            ' text, period, total perceptions "PERC", the base above, "51A" and
                            ' the social security deduction "52", with zeros for the remaining
                            ' arguments. The "52" value therefore depends on d_52_Imss having run.
                            mCONCEPTOS.Item("55").TOTAL = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, CStr(mPERIODO.TipoNomina), mPERIODO.Clave, mCONCEPTOS.Item("PERC").TOTAL, PercBase, mCONCEPTOS.Item("51A").TOTAL, mCONCEPTOS.Item("52").TOTAL, 0, 0, 0, 0, 0)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

End Class
