' Computes payroll concept totals for one worker and one period by reading and writing entries of
' a concept collection keyed by code strings such as "51C", "52" or "01A". Many methods share one
' pattern: when a concept is marked Capturado, its Total takes a captured value, and Exento and
' Gravado are then reset to zero. Other methods derive a Total from concepts that must already be
' computed: 51G and 51J read 01A, 51F reads 51J, 53 reads 45, and 52 reads day counts, shared
' parameters in gPARAMS02 and the rate table MOD_TABLAS.dbPORCIMSS. No method sets a return value,
' so results reach callers only through the mutated concept objects. Each method catches any
' exception and shows it in a message box rather than propagating it.
Imports Microsoft.Win32
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PRINT

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills concept 51C from a captured amount or, when nothing was captured, from the worker's
    ''' pending balances. For each balance with key 51C it adds the scheduled discount while the
    ''' balance exceeds it, otherwise the whole remaining balance. Example: Saldo 500 and Descuento
    ''' 200 give SALD 300, so Total grows by 200 and Saldo becomes 300. Saldo 150 and Descuento 200
    ''' give SALD -50, so Total grows by 150 and Saldo becomes 0. A null balance collection leaves
    ''' the concept untouched.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim SALD As Double
            Dim S As CLS_SALDOS
            If mCONCEPTOS("51C").Capturado Then
                ' Both branches end with Total equal to Cap1, because the else branch runs only
                ' when Cap1 is zero.
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each S In mSALDOS
                        If S.ClaveConcepto = "51C" Then
                            SALD = (S.Saldo - S.Descuento)
                            With mCONCEPTOS("51C")
                                ' Total is added to rather than reset, so any amount already in
                                ' 51C and every matching balance accumulate into it.
                                .Total += IIf(SALD > 0, S.Descuento, S.Saldo)
                            End With
                            ' Saldo is overwritten for each matching balance, so with several 51C
                            ' balances only the last one's remainder is kept.
                            mCONCEPTOS("51C").Saldo = IIf(SALD > 0, SALD, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total changes only for a nonzero Cap1, Cap2 or Cap3 of 51E, checked in that order. When all
    ''' of these are zero, Total keeps its previous value.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' The Capturado flag is not consulted here, so a nonzero captured value applies
                ' even when the concept is not marked captured.
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total changes only when 51B is captured, and then it takes Cap1 even when Cap1 is zero.
    ''' Exento and Gravado are zeroed on every call, so the concept never keeps an exempt or taxable
    ''' split.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If

                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the same 51C entry as d_51C_AJUSTE_CREDITO_. When 51C is captured, both methods set
    ''' Total to Cap1. When it is not captured, this method keeps the Total accumulated from
    ''' balances and only zeroes Exento and Gravado.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If

                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same captured-or-keep pattern as 51B, applied to concept 51D.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If

                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shares concept 51E with d_51E_ComplementoSubsidioEmpleo. If 51E is captured and this method
    ''' runs later, Total becomes Cap1 even when Cap1 is zero, replacing any Cap2 or Cap3 chosen
    ''' there.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If

                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado and always sets 51G to a flat 10% of concept 01A's Total, so 01A must be
    ''' computed first. Example: 01A of 10,000 gives 1,000. Exento and Gravado are left as they
    ''' were.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim Concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim Anual As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim ISRHONORARIOS As Double = 0

                Dim Bruto As Double = Concepto("01A").Total
                Dim Tasa As Double = 0.1
                Dim Isr As Double = Bruto * Tasa

                Concepto("51G").Total = Isr


            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same captured-or-keep pattern as 51B, applied to concept 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If

                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same captured-or-keep pattern as 51B, applied to concept 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If

                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless captured, 51J is minus 16% of 01A's Total, so the result is negative. Example: 01A of
    ''' 10,000 gives -1,600. d_51F_IVA_RETENIDO_ reads this value, so this method must run before
    ''' it.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = mCONCEPTOS("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless captured, 51F is two thirds of 51J with the sign flipped. Example: a 51J of -1,600
    ''' gives -(-533.33 × 2) = 1,066.67. A positive captured 51J would therefore produce a negative
    ''' 51F.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = (.Item("51J").Total / 3) * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the worker's social security quota into concept 52 and the part made of CuotaRT
    ''' plus CuotaCV into 52A. A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if
    ''' all are zero. Otherwise the method reads day-count concepts, the daily and integrated wages,
    ''' the UMA from gPARAMS02 and the dated rate row, then sums five quota components.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO
                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim Anual As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim UMADiario As Double = gPARAMS02.UMA_Diario
                Dim UMADObrero As Double = gPARAMS02.UMA_Diario

                ' Number of days in the month of the period start, for example 31 for a period
                ' starting in a 31-day month. It is used only in the Fonacot extra-day test.
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim DiasCotizadosAnual As Integer = Anual("DAUS").AcumuladoMensual

                ' Annual contributed days are the DAUS accumulation minus the accumulated DINCAP,
                ' DIASM and DIAST days.
                DiasCotizadosAnual = DiasCotizadosAnual - (Anual("DINCAP").AcumuladoMensual + Anual("DIASM").AcumuladoMensual + Anual("DIAST").AcumuladoMensual)

                Dim DiasPrevios As Integer
                If DiasPrevios >= 7 Then
                    DiasCotizadosAnual = DiasCotizadosAnual - 7
                Else
                    DiasCotizadosAnual = 0
                End If

                Dim DiasCotizadosMes As Integer = A("DAUS").Total
                ' Monthly contributed days are DAUS minus this period's DINCAP, DIASM and DIAST.
                ' Example: 15 - (2 + 1 + 0) = 12.
                DiasCotizadosMes = DiasCotizadosMes - (A("DINCAP").Total + A("DIASM").Total + A("DIAST").Total)

                Dim DiasCotizadosMesAnual As Integer = DiasCotizadosAnual + DiasCotizadosMes
                DiasCotizadosMesAnual = IIf(DiasCotizadosMesAnual < 0, 0, DiasCotizadosMesAnual)

                ' Base day count for all quota day variables: the sum of the DVIG, DPEND, SEPD and
                ' DVAC totals.
                Dim DiasCot As Integer = A("DVIG").Total + A("DPEND").Total + A("SEPD").Total + A("DVAC").Total

                Dim Fonacot As Integer = 0
                ' Adds one extra day only when all five conditions hold: a 31-day month, a
                ' category starting with "Q", a month-end period, a trimmed worker type starting
                ' with "C", and PagoConfianza switched on.
                If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(TRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then Fonacot = 1

                Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("52")

                ' The three plain day counts are identical: DiasCot minus absence days plus the
                ' extra day. The two _F counts also subtract DiasCotizadosMes. Example: DiasCot
                ' 15, absences 3, extra 1 and month days 12 give 13 for the plain counts and 1 for
                ' the _F counts.
                Dim DiasCotizados As Integer = DiasCot - (A("DINCAP").Total + A("DIASM").Total + A("DIAST").Total) + Fonacot
                Dim DiasCotizadosEyM As Integer = DiasCot - (A("DINCAP").Total + A("DIASM").Total + A("DIAST").Total) + Fonacot
                Dim DiasCotizadosIV As Integer = DiasCot - (A("DINCAP").Total + A("DIASM").Total + A("DIAST").Total) + Fonacot
                Dim DiasCotizadosEyM_F As Integer = DiasCot - DiasCotizadosMes - (A("DINCAP").Total + A("DIASM").Total + A("DIAST").Total) + Fonacot
                Dim DiasCotizadosIV_F As Integer = DiasCot - DiasCotizadosMes - (A("DINCAP").Total + A("DIASM").Total + A("DIAST").Total) + Fonacot
                ' Negative day counts are clamped to zero, so a quota cannot turn negative through
                ' its day factor.
                DiasCotizados = IIf(DiasCotizados < 0, 0, DiasCotizados)
                DiasCotizadosEyM = IIf(DiasCotizadosEyM < 0, 0, DiasCotizadosEyM)
                DiasCotizadosIV = IIf(DiasCotizadosIV < 0, 0, DiasCotizadosIV)
                DiasCotizadosEyM_F = IIf(DiasCotizadosEyM_F < 0, 0, DiasCotizadosEyM_F)
                DiasCotizadosIV_F = IIf(DiasCotizadosIV_F < 0, 0, DiasCotizadosIV_F)

                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1

                        ' Only the Cap1 path also adds the captured amount to the DNOM Total; Cap2
                        ' and Cap3 leave DNOM unchanged.
                        mCONCEPTOS("DNOM").Total += Concepto.Cap1
                    ElseIf Concepto.Cap2 <> 0 Then
                        Concepto.Total = Concepto.Cap2
                    ElseIf Concepto.Cap3 <> 0 Then
                        Concepto.Total = Concepto.Cap3
                    Else
                        Concepto.Total = 0
                    End If
                Else
                    ' Workers earning less than 1.0452 times the minimum wage get a 52 of zero.
                    ' Example: with a minimum of 200 the threshold is 209.04, so a daily wage of
                    ' 205 gets zero. Exit Function then skips the rest of the method, so 52A is
                    ' not written on this path.
                    If .SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        mCONCEPTOS("52").Total = 0

                        Exit Function
                    End If

                    Dim GratifProporcional As Double = (A("DVAC").Total * A("21").Total + A("30").Total) / 365
                    Dim SueldoVacaciones_ As Double = (A("10").Total + A("19").Total + A("18").Total + A("17").Total + A("45").Total) / DiasCot

                    ' The integrated daily wage is the base for every quota below; CuotaRT and
                    ' CuotaCV cap it.
                    Dim SDI_Ene As Double = .SueldoIntegrado

                    Dim KYm As Double
                    Dim RTm As Double
                    Dim KPm As Double
                    Dim KSh As Double
                    Dim FYO1 As Double

                    Dim Kym_st As Integer
                    Dim KSh_st As Integer

                    ' The newest rate row dated no later than the period start is used. If no
                    ' row matches, every rate and cap stays zero, so every quota comes out as 0.
                    ' A DBNull column also counts as 0.
                    Dim row() As DataRow = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If row.Length > 0 Then
                        Dim rowPorc As DataRow = row(0)

                        ' Column-to-variable mapping: cpt feeds RTm for CuotaFV, pdt feeds KPm for
                        ' CuotaIV, crpt feeds KSh for CuotaIV_F, ivt feeds FYO1 for CuotaRT, and
                        ' cvt feeds KYm for CuotaCV. The two cap multipliers, cvst and ivst, go
                        ' into Integer variables, so fractional values are rounded to whole
                        ' numbers.
                        RTm = IIf(IsDBNull(rowPorc("cpt")), 0, rowPorc("cpt"))
                        KPm = IIf(IsDBNull(rowPorc("pdt")), 0, rowPorc("pdt"))
                        KSh = IIf(IsDBNull(rowPorc("crpt")), 0, rowPorc("crpt"))
                        FYO1 = IIf(IsDBNull(rowPorc("ivt")), 0, rowPorc("ivt"))
                        KYm = IIf(IsDBNull(rowPorc("cvt")), 0, rowPorc("cvt"))
                        Kym_st = IIf(IsDBNull(rowPorc("cvst")), 0, rowPorc("cvst"))
                        KSh_st = IIf(IsDBNull(rowPorc("ivst")), 0, rowPorc("ivst"))
                    End If

                    Dim DiasNomina As Integer = A("DNOM").Total
                    Dim DiasFalta As Integer = A("DINCAP").Total + A("DIASM").Total + A("DIAST").Total
                    ' In a QUINCENAL period with 15 or more absence days, the extra Fonacot day is
                    ' taken back out of the payroll days.
                    If PER.Categoria = "QUINCENAL" And DiasFalta >= 15 Then
                        DiasNomina = DiasNomina - Fonacot
                    End If
                    Dim DiasTrab As Integer = A("DAUS").Total - DiasFalta

                    DiasNomina = IIf(DiasNomina <= 0, 0, DiasNomina)
                    DiasFalta = IIf(DiasFalta <= 0, 0, DiasFalta)
                    DiasTrab = IIf(DiasTrab <= 0, 0, DiasTrab)

                    If DiasCotizadosMesAnual > 7 Then
                    End If

                    ' Absence days are cleared whenever payroll days are fewer than absence days
                    ' plus worked days.
                    If Not DiasNomina >= (DiasFalta + DiasTrab) Then
                        DiasFalta = 0
                    End If

                    'ENFERMEDADES Y MATERNIDAD
                    Dim CuotaFV As Double = (SDI_Ene - (UMADiario * 3)) * (RTm / 100) * DiasCotizados
                    If CuotaFV < 0 Then
                        CuotaFV = 0
                    End If

                    'INVALIDEZ Y VIDA
                    Dim CuotaIV As Double = (SDI_Ene * (KPm / 100)) * DiasCotizadosEyM
                    Dim CuotaIV_F As Double = (SDI_Ene * (KSh / 100)) * DiasCotizadosIV

                    'RIMATSS
                    Dim CuotaRT As Double
                    ' The wage base is capped at KSh_st times the UMA. Example: KSh_st 25 and UMA
                    ' 100 give a cap of 2,500, so an SDI of 3,000 is charged as 2,500. With an
                    ' equal SDI both branches give the same result.
                    If .SueldoIntegrado >= (KSh_st * UMADiario) Then
                        CuotaRT = UMADiario * KSh_st * (FYO1 / 100) * DiasCotizadosEyM_F
                    Else
                        CuotaRT = .SueldoIntegrado * (FYO1 / 100) * DiasCotizadosEyM_F
                    End If

                    Dim CuotaCV As Double
                    ' Uses the same capping rule as CuotaRT, with the cap Kym_st, the rate KYm and
                    ' the day count DiasCotizadosIV_F.
                    If .SueldoIntegrado >= (Kym_st * UMADiario) Then
                        CuotaCV = UMADiario * Kym_st * (KYm / 100) * DiasCotizadosIV_F
                    Else
                        CuotaCV = .SueldoIntegrado * (KYm / 100) * DiasCotizadosIV_F
                    End If

                    If CuotaFV < 0 Then
                        CuotaFV = 0
                    End If
                    Dim Sumita As Double

                    Sumita = CuotaFV + CuotaIV + CuotaIV_F + CuotaRT + CuotaCV

                    A("52").Total = Sumita

                    ' The 52A amount is also part of Sumita, so 52's Total already includes it.
                    A("52A").Total = CuotaRT + CuotaCV

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 52A replaces the value d_52_Imss wrote, if this method runs after it. Without
    ''' capture the computed value stays, and only Exento and Gravado are zeroed.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If

                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same captured-or-keep pattern as 51B, applied to concept 52D.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If

                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keeps concepts 53 and 45 equal. A captured 53 pushes Cap1 into both, otherwise 53 copies
    ''' 45's current Total. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim PER As CLS_PERIODO = mPERIODO

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same captured-or-keep pattern as 51B, applied to concept 53A.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If

                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets Total to Cap1 only when 53B is captured. Unlike 53A, it leaves Exento and Gravado as
    ''' they were.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO
                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as d_53B_CUOTA_SINDICAL_DEFUNCION_, applied to concept 53C: Total is set only on
    ''' capture, and Exento and Gravado are not reset.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO
                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
End Class
