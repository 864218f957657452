' Works out the payroll deduction concepts for the 51 (ISR, IVA, subsidy adjustments), 52 (IMSS)
' and 53 (pantry vouchers, union dues, death insurance) keys by writing Total, Exento, Gravado and
' Saldo into the shared concept collection passed to each method. Most methods follow one pattern:
' if the concept is flagged Capturado, the captured Cap1 value wins; otherwise the value is
' derived from other concepts, from balance records or from the IMSS rate table, or left as it
' was. Several results depend on concepts filled earlier, so call order matters: 51G and 51J read
' 01A, 51F reads 51J, 53 reads 45, and 52 reads the day counters and the vacation and bonus
' concepts. Any exception, such as a missing key, is shown in a MessageBox and swallowed, so the
' run continues with whatever was already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.DATOS

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO
#Region "Calculo Conceptos"
    ''FORMULAS 51C
    Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        ' Either takes the captured amount or takes this period's instalment from the pending 51C
        ' balance records.
        Try
            Dim Saldo As Double
            Dim mSALDO As CLS_SALDOS
            ' Both captured branches amount to Total = Cap1, since a zero Cap1 gives zero either
            ' way.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' With no balance collection, Total and Saldo keep their current values.
                If mSALDOS IsNot Nothing Then
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' Saldo is what remains after this period's discount. Example: balance
                            ' 500 and discount 200 give 300, so 200 is charged and 300 stays
                            ' pending. Balance 150 and discount 200 give -50, so only the 150 left
                            ' is charged and the remainder becomes 0.
                            Saldo = mSALDO.Saldo - mSALDO.Descuento
                            With mCONCEPTOS.Item("51C")
                                ' Total is added to rather than assigned, so several matching 51C
                                ' balance records accumulate. Saldo below is overwritten and keeps
                                ' only the last match.
                                .Total += IIf(Saldo > 0, mSALDO.Descuento, mSALDO.Saldo)
                            End With
                            mCONCEPTOS.Item("51C").Saldo = IIf(Saldo > 0, Saldo, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' The error is only displayed; the caller is not told the concept failed.
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Uses the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. If all three are
        ' zero, Total is left untouched. d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ also writes concept
        ' 51E.
        Try

            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                Else
                    If .Item("51E").Cap2 <> 0 Then
                        .Item("51E").Total = .Item("51E").Cap2
                    Else
                        If .Item("51E").Cap3 <> 0 Then
                            .Item("51E").Total = .Item("51E").Cap3
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' When not captured, Total keeps whatever it already held. Exento and Gravado are always
        ' zeroed, so this concept never carries an exempt/taxable split.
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
    ''' Same captured-only pattern as 51B. d_51C_AJUSTE_CREDITO_ also writes 51C, so the method run
    ''' later decides Exento and Gravado, and a captured Total here replaces any balance-derived
    ''' Total.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Captured Cap1 becomes Total, otherwise Total is kept; the exempt and taxable parts are
    ''' always cleared.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Writes the same 51E concept as d_51E_ComplementoSubsidioEmpleo but only from Cap1 and only
    ''' when captured, and it also clears Exento and Gravado.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''FORMULAS 51G
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Always recalculated, with no captured override: Total is 10% of concept 01A's Total, so
        ' 01A must already be computed. Example: 01A = 10,000 gives 51G = 1,000.
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    Dim ra As Double

                    ''Tasa 10% sobre lo pagado, sin considerar deducciones
                    ra = .Item("01A").Total
                    Dim hon As Double = ra * 0.1
                    .Item("51G").Total = hon

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function
    ''FORMULAS 51H
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Captured-only pattern: Cap1 to Total when captured, and the exempt and taxable parts
        ' always zero.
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
    ''FORMULAS 51I
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same captured-only pattern as the other adjustment concepts.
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
    ''FORMULAS 51J
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When not captured, the IVA is 16% of concept 01A with its sign flipped. Example:
                ' 01A = 10,000 gives 51J = -1,600. 01A must be computed before this runs.
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ''IVA calculado en función a lo pagado sin considerar deducciones
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''FORMULAS 51F
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Withheld IVA is two thirds of 51J with the sign flipped back, so 51J must be
                    ' computed first. Example: 51J = -1,600 gives -1,600 / 3 * 2 * -1 = 1,066.67.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
    ''FORMULA IMSS 52
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes the IMSS employee quota as five parts: the excess over three UMA, the
        ' integrated-salary part, the medical part, and two parts capped at a multiple of UMA. It
        ' writes the total to 52 and the sum of the last two parts to 52A. Each part uses its own
        ' day count, and the rates come from the newest row of the IMSS rate table.
        Try
            With mCONCEPTOS
                Dim Dias As Integer
                Dim DiasFaltas As Integer
                Dim cDia As Integer

                With mPERIODO
                    With mTRABAJADOR
                        Dim CONCEPTO As CLS_CONCEPTO
                        Dim ImssApartirDeDias As Double
                        Dim ImssTotal As Double
                        Dim ImssCesantiaVejez As Double
                        Dim CUOTA_VEJEZ_PATRONAL As Double
                        Dim EXC_PATRONAL_PORMIL As Double
                        Dim GTOS_MED_PEN_PATRON As Double
                        Dim RIESGO_TRAB_TASA As Double
                        ' Number of daily UMA above which the excess part is charged.
                        Dim NVECES As Integer = 3
                        Dim CVT As Double
                        Dim ACVT As Integer
                        Dim AFCV As Integer

                        Dim UMA As Double = 0
                        Dim SBC2 As Double = 0

                        Dim PORC_IMSS As DataRow()
                        Dim mPORC_IMSS As DataRow
                        Dim Integrado As Double

                        ' The daily UMA from the global parameters is both the base of the excess
                        ' threshold and the unit of the caps below.
                        UMA = gPARAMS02.UMA_Diario
                        SBC2 = gPARAMS02.UMA_Diario

                        ' Days in the month of the period's start date; it matters only for the
                        ' extra 31st-day rule.
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dias = mANUALES("DAUS").AcumuladoMensual
                        Dim Incapacidades = mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual
                        Dias = Dias - Incapacidades
                        If cDia >= 7 Then
                            Dias = Dias - 7
                        Else
                            Dias = 0
                        End If

                        ' Absence days for this period, excluding the incapacity, maternity and
                        ' related days that are subtracted separately.
                        DiasFaltas = mCONCEPTOS("DAUS").Total
                        Dim IncapActual = mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total
                        DiasFaltas = DiasFaltas - IncapActual

                        ' Base IMSS days are the period's DVIG plus DPEND days.
                        Dim DiasImss As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total

                        Dim DiasSD As Integer = 0
                        ' One extra day is added only when all of these hold: the month has 31
                        ' days, the period category starts with Q or M, the period closes the
                        ' month, the worker's CategoriaFactor is C, and PagoConfianza is on.
                        ' Example: a Q period ending on 31 January for a C worker turns 15 days
                        ' into 16.
                        If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                            DiasSD = 1
                        End If

                        CONCEPTO = mCONCEPTOS("52")

                        DiasImss = DiasImss + DiasSD

                        Dim DiasFaltasImss As Integer
                        ' The first three day counts subtract only incapacity-type days; the last
                        ' two also subtract absences. Example: DiasImss 15, DAUS 3 and incapacity
                        ' days 2 give DiasFaltas 1, 13 days for the first three parts and 15 - 1 -
                        ' 2 = 12 for the last two.
                        DiasFaltasImss = DiasImss - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                        Dim DiasFaltasMedPenImss As Integer
                        DiasFaltasMedPenImss = DiasImss - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                        Dim DiasFaltasRiesgo As Integer
                        DiasFaltasRiesgo = DiasImss - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                        Dim diasfaltasInfonavit As Integer
                        diasfaltasInfonavit = DiasImss - DiasFaltas - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                        Dim diasfaltasSarImss As Integer
                        diasfaltasSarImss = DiasImss - DiasFaltas - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

                        ' Negative day counts are clamped to zero so that excess incapacity days
                        ' cannot produce negative quotas.
                        DiasFaltasImss = IIf(DiasFaltasImss < 0, 0, DiasFaltasImss)
                        DiasFaltasMedPenImss = IIf(DiasFaltasMedPenImss < 0, 0, DiasFaltasMedPenImss)
                        DiasFaltasRiesgo = IIf(DiasFaltasRiesgo < 0, 0, DiasFaltasRiesgo)
                        diasfaltasInfonavit = IIf(diasfaltasInfonavit < 0, 0, diasfaltasInfonavit)
                        diasfaltasSarImss = IIf(diasfaltasSarImss < 0, 0, diasfaltasSarImss)

                        ' A captured quota uses the first nonzero Cap field, or 0 if all are zero.
                        ' Only a Cap1 value is also added to concept DNOM, and 52A is not touched
                        ' in any captured case.
                        If CONCEPTO.Capturado Then
                            If CONCEPTO.Cap1 <> 0 Then
                                CONCEPTO.Total = CONCEPTO.Cap1
                                mCONCEPTOS("DNOM").Total += CONCEPTO.Cap1
                            ElseIf CONCEPTO.Cap2 <> 0 Then
                                CONCEPTO.Total = CONCEPTO.Cap2
                            ElseIf CONCEPTO.Cap3 <> 0 Then
                                CONCEPTO.Total = CONCEPTO.Cap3
                            Else
                                CONCEPTO.Total = 0
                            End If
                        Else
                            ' Workers earning less than the minimum wage times 1.0452 get a zero
                            ' quota, and the method exits early, leaving 52A as it was.
                            If .SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                                mCONCEPTOS("52").Total = 0
                                Exit Function
                            End If
                            Dim VACATS As Double = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365

                            Dim Premio_puntualidad_asis_bono_acuerdo_todo_S_Premio = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / DiasImss

                            Integrado = .SueldoIntegrado

                            ' The filter compares FECHA with the current clock rather than the
                            ' period dates, and sorts newest first, so row 0 holds the latest
                            ' rates in force. If no row matches, every rate stays 0 and every part
                            ' comes out 0.
                            PORC_IMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC") 'ESTO SON LOS PORCENTAJES DEL I.M.S.S

                            If PORC_IMSS.Length > 0 Then
                                mPORC_IMSS = PORC_IMSS(0)
                                CUOTA_VEJEZ_PATRONAL = IIf(Not IsDBNull(mPORC_IMSS("cpt")), mPORC_IMSS("cpt"), 0)
                                EXC_PATRONAL_PORMIL = IIf(Not IsDBNull(mPORC_IMSS("pdt")), mPORC_IMSS("pdt"), 0)
                                GTOS_MED_PEN_PATRON = IIf(Not IsDBNull(mPORC_IMSS("crpt")), mPORC_IMSS("crpt"), 0)
                                RIESGO_TRAB_TASA = IIf(Not IsDBNull(mPORC_IMSS("ivt")), mPORC_IMSS("ivt"), 0)
                                CVT = IIf(Not IsDBNull(mPORC_IMSS("cvt")), mPORC_IMSS("cvt"), 0)
                                ' ACVT and AFCV are Integer, so their table values become whole
                                ' multiples of UMA when assigned.
                                ACVT = IIf(Not IsDBNull(mPORC_IMSS("cvst")), mPORC_IMSS("cvst"), 0)
                                AFCV = IIf(Not IsDBNull(mPORC_IMSS("ivst")), mPORC_IMSS("ivst"), 0)
                            End If

                            ' The rate is a percentage applied only to the part of the integrated
                            ' salary above three UMA. Example: integrated 500, UMA 100 and rate
                            ' 0.40 give (500 - 300) * 0.004 = 0.8 per day, or 10.4 over 13 days. A
                            ' salary below the threshold gives a negative value, which is clamped
                            ' to 0 next.
                            ImssApartirDeDias = ((Integrado - UMA * NVECES) * (CUOTA_VEJEZ_PATRONAL / 100)) * DiasFaltasImss

                            If ImssApartirDeDias < 0 Then ImssApartirDeDias = 0

                            ' Applied to the whole integrated salary, with no threshold, over the
                            ' day count that excludes incapacity days.
                            Dim InfonavitPr_antig_ag = ((Integrado) * (EXC_PATRONAL_PORMIL / 100)) * DiasFaltasMedPenImss

                            ' Applied to the whole integrated salary over its own day count, which
                            ' equals the other incapacity-adjusted counts.
                            Dim ImssGastoMedicoPorEnfermedadYMaternidad = (Integrado * (GTOS_MED_PEN_PATRON / 100)) * DiasFaltasRiesgo ''GASTO MEDICO POR ENFERMEDAD Y MATERNIDAD

                            ' The base is capped at AFCV times UMA. Example: AFCV 25 and UMA 100
                            ' cap the base at 2,500, so an integrated salary of 3,000 is charged
                            ' on 2,500. This part uses the day count that also excludes absences.
                            If .SueldoIntegrado >= AFCV * UMA Then
                                ImssTotal = UMA * AFCV * (RIESGO_TRAB_TASA / 100) * diasfaltasInfonavit
                            Else
                                ImssTotal = .SueldoIntegrado * (RIESGO_TRAB_TASA / 100) * diasfaltasInfonavit
                            End If

                            ' Same capping rule with the ACVT multiple and the CVT rate, over the
                            ' SAR day count, which also excludes absences.
                            If .SueldoIntegrado >= ACVT * UMA Then
                                ImssCesantiaVejez = UMA * ACVT * (CVT / 100) * diasfaltasSarImss
                            Else
                                ImssCesantiaVejez = .SueldoIntegrado * (CVT / 100) * diasfaltasSarImss
                            End If
                            If ImssApartirDeDias < 0 Then ImssApartirDeDias = 0
                            ' 52 is the sum of all five parts; 52A repeats only the two capped
                            ' parts. d_52A_IMSS_CESENTIA_VEJEZ_ replaces 52A only when it is
                            ' captured.
                            mCONCEPTOS("52").Total = ImssApartirDeDias + InfonavitPr_antig_ag + ImssGastoMedicoPorEnfermedadYMaternidad + ImssTotal + ImssCesantiaVejez
                            mCONCEPTOS("52A").Total = ImssTotal + ImssCesantiaVejez
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Keeps the 52A value set by d_52_Imss unless a captured Cap1 replaces it; the exempt and
    ''' taxable parts are always cleared.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' The refund concept only takes a value when captured; otherwise Total stays as it was and
    ''' Exento and Gravado are zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    ''FORMULA 53 53A 53B 53C
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A captured voucher amount also overwrites concept 45, so 45 follows the
                        ' capture. Otherwise 53 mirrors 45, which must already be computed.
                        If .Item("53").Capturado Then
                            .Item("53").Total = .Item("53").Cap1
                            mCONCEPTOS("45").Total = .Item("53").Cap1
                        Else
                            .Item("53").Total = .Item("45").Total
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only pattern with the exempt and taxable parts cleared.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only the captured Cap1 is applied; unlike the 51 and 52 concepts, Exento and Gravado are
        ' not reset here.
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("53B").Capturado Then
                            .Item("53B").Total = .Item("53B").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same as 53B: Total changes only when captured, and the exempt and taxable parts are left
        ' as they were.
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("53C").Capturado Then
                            .Item("53C").Total = .Item("53C").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
