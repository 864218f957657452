' Computes payroll deduction concepts for one worker and one period by reading and writing the
' Total, Exento and Gravado values in a concept collection keyed by concept code. Each method
' first checks for a captured value, either Cap1 when Capturado is set or the first nonzero of
' Cap1, Cap2 and Cap3. Otherwise it derives the total from other concepts, worker and period data,
' gPARAMS02, and global DataTables. Several methods read concepts filled earlier (53 reads 45, 54
' reads 42, 55 reads PERC, 51, 51A and 52), so those must already be computed. 53A, 53B and 55A
' add their totals into PGR1, so each must run only once per pass.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS.ESPIRIT
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

#Region " Conceptos "
    ''' <summary>
    ''' Produces concept 52 in three ways. A captured Cap1 is used as is. A daily salary at or below
    ''' SalarioMinimoDf gives 0. Otherwise the total is the sum of five contributions, each built
    ''' from the integrated salary, a percentage from the dated dbPORCIMSS row, and a day count. It
    ''' also resets 52A to 0. The function assigns no return value; its results live only in the
    ''' concept collection.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mUma As Double = gPARAMS02.UMA_Diario
                Dim mUma_2 As Double = gPARAMS02.UMA_Diario

                ' Days in the calendar month of the period's start date; a start in March gives
                ' 31, which is one of the conditions for the extra day below.
                Dim mDiasMes As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mDias_descontar As Double
                Dim mDiasDesto_Incapa As Double

                ' Uses monthly accumulations from the annual collection: DAUS minus DIASP, then
                ' minus the DINCAP, DIASM and DIAST accumulations together.
                mDias_descontar = mANUALES_("DAUS").AcumuladoMensual - mANUALES_("DIASP").AcumuladoMensual
                mDias_descontar = mDias_descontar - (mANUALES_("DINCAP").AcumuladoMensual + mANUALES_("DIASM").AcumuladoMensual + mANUALES_("DIAST").AcumuladoMensual)

                If mDiasDesto_Incapa >= 7 Then mDias_descontar = mDias_descontar - 7 Else mDias_descontar = 0

                ' Uses the current period's DAUS total, unlike the monthly figures above.
                Dim mDiasPeriodo As Double = .Item("DAUS").Total
                Dim mDiasAusentismo_Plus = mDias_descontar + mDiasPeriodo
                ' Clamps the combined count at zero, so -3 becomes 0 while 2 stays 2.
                mDiasAusentismo_Plus = CDbl(IIf((mDiasAusentismo_Plus < 0), 0, mDiasAusentismo_Plus))

                Dim mDiasReales As Double
                ' Day base for the period, summed from seven day concepts.
                mDiasReales = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("DPXP").Total
                Dim mDias7vo As Double = 0
                ' One extra day is added only when every condition holds: a 31-day month, a
                ' category starting with Q, a month-end period, a trimmed worker type starting
                ' with C, and PagoConfianza on. VB And does not short-circuit, so every operand is
                ' evaluated.
                If mDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And _
                                Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then mDias7vo = 1
                Dim mConcepto_52 As CLS_CONCEPTO = mCONCEPTOS.Item("52")
                ' The first three day counts hold the same value: real days minus DINCAP, DIASM
                ' and DIAST. The two P counts also subtract the period's DAUS. With 15 real days,
                ' 2 DINCAP and 1 DAUS, they give 13 and 12.
                Dim mDiasHonAus As Double = mDiasReales - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim mDiasHonAus_Fact As Double = mDiasReales - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim mDiasHonAus_Desto As Double = mDiasReales - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim mDiasHonAusP_Desto As Double = mDiasReales - mDiasPeriodo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim mDiasHonAusP As Double = mDiasReales - mDiasPeriodo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' A captured value replaces the whole calculation, and 52A is not touched on this
                ' path.
                If mConcepto_52.Capturado Then
                    mConcepto_52.Total = mConcepto_52.Cap1
                Else
                    If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("52").Total = 0
                    Else
                        Dim mPrimaDom As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365 'prima dom p/aguinaldo
                        Dim mComisionesOtras As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mDiasReales
                        Dim mSueldoIntegrado As Double = mTRABAJADOR_.SueldoIntegrado

                        Dim mPorcIMSS As Double
                        Dim mCuotaPatAdicional As Double
                        Dim mRiesgoPatronal As Double
                        Dim mINFONAVIT_PatAdicional As Double
                        Dim mEdadGarantizado As Integer
                        Dim mRiesgoPatronal_sbUma As Integer
                        Dim mEdadGarantizado_sbUma As Double


                        Dim dtSele_Porc As DataRow()
                        Dim dr_Porc As DataRow
                        ' Rates come from the newest dbPORCIMSS row dated no later than the
                        ' period's start date. If no row qualifies, every rate stays 0 and
                        ' concept 52 ends at 0.
                        dtSele_Porc = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                        If dtSele_Porc.Length > 0 Then
                            dr_Porc = dtSele_Porc(0)
                            mCuotaPatAdicional = IIf(Not IsDBNull(dr_Porc("cpt")), dr_Porc("cpt"), 0)
                            mINFONAVIT_PatAdicional = IIf(Not IsDBNull(dr_Porc("pdt")), dr_Porc("pdt"), 0)
                            mRiesgoPatronal = IIf(Not IsDBNull(dr_Porc("crpt")), dr_Porc("crpt"), 0)
                            mEdadGarantizado_sbUma = IIf(Not IsDBNull(dr_Porc("ivt")), dr_Porc("ivt"), 0)
                            mPorcIMSS = IIf(Not IsDBNull(dr_Porc("cvt")), dr_Porc("cvt"), 0)

                            ' These two targets are Integer, so cvst and ivst are converted with
                            ' banker's rounding: 25.5 becomes 26 and 24.5 becomes 24.
                            mRiesgoPatronal_sbUma = IIf(Not IsDBNull(dr_Porc("cvst")), dr_Porc("cvst"), 0)
                            mEdadGarantizado = IIf(Not IsDBNull(dr_Porc("ivst")), dr_Porc("ivst"), 0)

                        End If


                        Dim mBaseIMSS As Double
                        ' Adds the extra day to the real-day sum to form a separate base for the
                        ' adjustments that follow.
                        mBaseIMSS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + _
                                            .Item("SEPD").Total + mDias7vo + .Item("DFXV").Total + .item("DPXP").Total
                        Dim mDiasFaltaIncaPat As Double = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total

                        ' In QUINCENAL periods with 15 or more combined DINCAP, DIASM and DIAST
                        ' days, the extra day is taken back out.
                        If mPERIODO_.Categoria = "QUINCENAL" And mDiasFaltaIncaPat >= 15 Then mBaseIMSS = mBaseIMSS - mDias7vo
                        Dim mDiasTrabaj_Menos As Double = .Item("DAUS").Total - mDiasFaltaIncaPat
                        ' Floors the base and the two day counts at zero before they are compared.
                        mBaseIMSS = IIf(mBaseIMSS <= 0, 0, mBaseIMSS)
                        mDiasFaltaIncaPat = IIf(mDiasFaltaIncaPat <= 0, 0, mDiasFaltaIncaPat)
                        mDiasTrabaj_Menos = IIf(mDiasTrabaj_Menos <= 0, 0, mDiasTrabaj_Menos)

                        If mDiasAusentismo_Plus > 7 Then mRiesgoPatronal = mRiesgoPatronal
                        If mBaseIMSS < (mDiasFaltaIncaPat + mDiasTrabaj_Menos) Then mDiasFaltaIncaPat = 0

                        ' Only salary above three UMA is charged at the cpt percentage. With an
                        ' integrated salary of 500, UMA 100, cpt 1.1 and 13 days, the result is
                        ' 200 × 0.011 × 13 = 28.6. Salaries under three UMA go negative and are
                        ' floored to 0.
                        Dim mBaseIMSS_vejez As Double = (mSueldoIntegrado - (mUma * 3)) * (mCuotaPatAdicional / 100) * mDiasHonAus
                        If mBaseIMSS_vejez < 0 Then mBaseIMSS_vejez = 0


                        ' Full integrated salary at the pdt and crpt percentages, over the same
                        ' day count that excludes DINCAP, DIASM and DIAST.
                        Dim mCuotaPatronal_CV As Double = mSueldoIntegrado * (mINFONAVIT_PatAdicional / 100) * mDiasHonAus_Fact
                        Dim mCuotaPatronal_RY As Double = mSueldoIntegrado * (mRiesgoPatronal / 100) * mDiasHonAus_Desto
                        Dim mBaseIncremTasaCuota As Double
                        Dim mCuotaPatronal_INFONAVIT As Double

                        ' Caps the salary at ivst times UMA before applying ivt, over days that
                        ' also exclude DAUS. With ivst 25, UMA 100 and a salary of 3000, the base
                        ' is 2500.
                        If mTRABAJADOR_.SueldoIntegrado >= mEdadGarantizado * mUma Then
                            mCuotaPatronal_INFONAVIT = mUma * mEdadGarantizado * (mEdadGarantizado_sbUma / 100) * mDiasHonAusP_Desto
                        Else
                            mCuotaPatronal_INFONAVIT = mTRABAJADOR_.SueldoIntegrado * (mEdadGarantizado_sbUma / 100) * mDiasHonAusP_Desto
                        End If

                        ' Same cap pattern, using cvst as the UMA multiple and cvt as the
                        ' percentage.
                        If mTRABAJADOR_.SueldoIntegrado >= mRiesgoPatronal_sbUma * mUma Then
                            mBaseIncremTasaCuota = mUma * mRiesgoPatronal_sbUma * (mPorcIMSS / 100) * mDiasHonAusP
                        Else
                            mBaseIncremTasaCuota = mTRABAJADOR_.SueldoIntegrado * (mPorcIMSS / 100) * mDiasHonAusP
                        End If

                        If mBaseIMSS_vejez < 0 Then mBaseIMSS_vejez = 0
                        ' Concept 52 is the sum of the five parts; 52A is always zeroed on this
                        ' path.
                        .Item("52").Total = mBaseIMSS_vejez + mCuotaPatronal_CV + mCuotaPatronal_RY + mCuotaPatronal_INFONAVIT + mBaseIncremTasaCuota
                        .Item("52A").Total = 0
                    End If
                End If

            End With
        Catch exc As Exception
            ' On error only a message is shown, and totals already written stay as they are.
            MessageBox.Show("d_52_IMSS_ : " & exc.Message)
        End Try
    End Function
#End Region
#Region " Exentos "
#End Region
#Region " Gravados "

    ''' <summary>
    ''' A captured 53 overwrites both 53 and 45 with Cap1. Otherwise 53 mirrors 45, so 45 must be
    ''' computed before this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the total; otherwise the existing total is kept. The total is added
    ''' to PGR1 on every call and is fully gravado, since Exento is forced to 0.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
                .Item("PGR1").Total += .Item("53A").Total
                .Item("53A").Exento = 0
                .Item("53A").Gravado = .Item("53A").Total - .Item("53A").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 53A: the optional captured total is added to PGR1 and treated as entirely
    ''' gravado.
    ''' </summary>
    Public Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
                .Item("PGR1").Total += .Item("53B").Total
                .Item("53B").Exento = 0
                .Item("53B").Gravado = .Item("53B").Total - .Item("53B").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53C changes only when captured; otherwise its existing total is left untouched.
    ''' </summary>
    Public Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
            End With
        Catch exc As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & exc.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' When captured with a nonzero Cap1, both 54 and 54A take Cap1. When captured with Cap1 at 0,
    ''' both are left as they were. When not captured, both copy concept 42.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & exc.Message)
        End Try
    End Function

#Region " Pension "

    ''' <summary>
    ''' A captured value wins. Otherwise the worker's basic kardex is loaded first, then the shared
    ''' pension routine receives company, worker, payroll type and period keys plus the PERC, 51,
    ''' 51A and 52 totals. Concept 52 must therefore already be calculated, and the five trailing
    ''' arguments are passed as zero.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    mTRABAJADOR_.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia( _
                                                mTRABAJADOR_.ClaveCompania, _
                                                mTRABAJADOR_.Clave, _
                                                mPERIODO_.TipoNomina, _
                                                mPERIODO_.Clave, _
                                                .Item("PERC").Total, _
                                                .Item("51").Total, _
                                                .Item("51A").Total, _
                                                .Item("52").Total, _
                                                0, _
                                                0, _
                                                0, _
                                                0, _
                                                0)
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 53A: the optional captured total is added to PGR1, with Exento 0 so Gravado
    ''' equals Total.
    ''' </summary>
    Public Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("55A").Capturado Then .Item("55A").Total = .Item("55A").Cap1
                .Item("PGR1").Total += .Item("55A").Total
                .Item("55A").Exento = 0
                .Item("55A").Gravado = .Item("55A").Total - .Item("55A").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & exc.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' A captured 56 takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all are zero.
    ''' Otherwise a Tipo_mov_infonavit of 1 gives 0, and credit types 1 through 4 compute a prorated
    ''' amount. Any other credit type leaves the existing total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

            Dim mDiasMes As Double = DateTime.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month)
            With mCONCEPTOS
                Dim mConcepto_56 As CLS_CONCEPTO = .Item("56")
                Dim mImporteFactor As Double
                Dim mDiasHonrYAguinaldo As Double
                Dim mDiasFaltaInfonavit As Integer
                Dim mValorCredito As Double = 0
                Dim mDias_reales As Double
                Dim mClave_trabajador As String
                Dim mImporteFactor2 As Double

                If mConcepto_56.Capturado Then

                    If mConcepto_56.Cap1 <> 0 Then
                        mConcepto_56.Total = mConcepto_56.Cap1
                    ElseIf mConcepto_56.Cap2 <> 0 Then
                        mConcepto_56.Total = mConcepto_56.Cap2
                    ElseIf mConcepto_56.Cap3 <> 0 Then
                        mConcepto_56.Total = mConcepto_56.Cap3
                    Else
                        mConcepto_56.Total = 0
                    End If

                Else
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or _
                            mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                            If mTRABAJADOR.InfonavitProporcional Then

                                ' Proportional mode starts from DiasCalculoInfonavit plus DFXV and
                                ' SEPD. It then subtracts one day per matching row in gdtFALTAS
                                ' (types F, O, P, R, S) and in gdtINCAPACIDADES (types I, M, T)
                                ' between the credit start and the period end, and floors the
                                ' result at zero.
                                mDias_reales = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total + mCONCEPTOS("SEPD").Total
                                Dim mCadSel As String = "(cve146='" & mTRABAJADOR_.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                Dim mDiasFaltasReposo As Integer = 0
                                Dim mIncapMatTra As Integer = 0
                                Dim mRow() As DataRow = gdtFALTAS.Select(mCadSel)
                                mDiasFaltasReposo = mRow.Length

                                mCadSel = "(CLAVE_TRABAJADOR='" & mTRABAJADOR_.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                mRow = gdtINCAPACIDADES.Select(mCadSel)
                                mIncapMatTra = mRow.Length
                                mDiasFaltasReposo = mDiasFaltasReposo + mIncapMatTra

                                mDias_reales = mDias_reales - mDiasFaltasReposo

                                If mDias_reales <= 0 Then mDias_reales = 0
                            Else
                                ' Non-proportional mode sums six day concepts and subtracts DAUS
                                ' and DINCAP; this result is not floored.
                                mDias_reales = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total _
                                                            + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total)
                                mDias_reales = mDias_reales - (mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DINCAP").Total)
                            End If

                            ' DiasTopeInfonavit is the divisor for type 2 prorating below.
                            mDiasHonrYAguinaldo = mTRABAJADOR.DiasTopeInfonavit

                            ' Types 1 and 4 take a percentage of the integrated salary. Credits
                            ' granted on or before the fixed cutoff date look the percentage up in
                            ' a table; later ones use ValorCredito directly.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                If DateTime.Compare(mTRABAJADOR_.FechaOtorgamiento, New Date(1998, 1, 30)) <= 0 Then

                                    Dim mSalarioMinimo_ As Double = gPARAMS02.UMA_Diario
                                    Dim mVSM As Double
                                    Dim drTablaDescontar() As DataRow
                                    Dim drTablaDescontar_0 As DataRow


                                    ' Expresses the salary as a multiple of the daily UMA; a
                                    ' salary of 350 with UMA 100 gives 3.5. The table row must
                                    ' satisfy Rango_inferior < multiple <= Rango_superior.
                                    mVSM = mTRABAJADOR_.SueldoIntegrado / mSalarioMinimo_

                                    drTablaDescontar = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior" & " < " & mVSM & " AND Rango_superior >= " & mVSM)

                                    If drTablaDescontar.Length > 0 Then
                                        drTablaDescontar_0 = drTablaDescontar(0)

                                        ' ValorCredito values of 20, 25 or 30 select the matching
                                        ' column of the row; any other value is used as is. If no
                                        ' row matches, the value stays 0 and the total comes out
                                        ' 0.
                                        If mTRABAJADOR_.ValorCredito = 20 Then
                                            mValorCredito = drTablaDescontar_0("20%")
                                        ElseIf mTRABAJADOR_.ValorCredito = 25 Then
                                            mValorCredito = drTablaDescontar_0("25%")
                                        ElseIf mTRABAJADOR_.ValorCredito = 30 Then
                                            mValorCredito = drTablaDescontar_0("30%")
                                        Else
                                            mValorCredito = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    mValorCredito = mTRABAJADOR.ValorCredito
                                End If

                                ' Percentage of salary times days: 25 percent of 400 over 14 days
                                ' gives 1400.
                                mConcepto_56.Total = (mValorCredito * (mTRABAJADOR.SueldoIntegrado * mDias_reales)) / 100
                                mImporteFactor = (mTRABAJADOR.SueldoIntegrado * mDiasHonrYAguinaldo * (mValorCredito / 100))

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then

                                ' Type 2 spreads a fixed ValorCredito over DiasTopeInfonavit days.
                                ' With 1200 spread over 30 days, 14 days give 560.
                                mConcepto_56.Total = ((mTRABAJADOR.ValorCredito / mDiasHonrYAguinaldo) * mDias_reales)
                                mImporteFactor = mTRABAJADOR.ValorCredito
                                mImporteFactor2 = (mImporteFactor / 30) * mDiasHonrYAguinaldo

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                ' Type 3 uses UMA when Aplica_Uma is "SI", else SalarioMinimoDf.
                                ' Evaluation runs left to right: with base 100, ValorCredito 20,
                                ' Dias_Bim 61 and 15 days, 4000 / 61 × 15 ≈ 983.6.
                                Dim mSaldoMinimoInfonavit_ As Double = IIf(mTRABAJADOR_.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mConcepto_56.Total = (mSaldoMinimoInfonavit_ * mTRABAJADOR.ValorCredito * 2) / mPERIODO_.Dias_Bim * mDias_reales

                                mImporteFactor = mSaldoMinimoInfonavit_ * mTRABAJADOR.ValorCredito

                                mImporteFactor2 = (mImporteFactor / 30) * mDiasHonrYAguinaldo

                            End If
                        End If
                    Else
                        ' A Tipo_mov_infonavit of 1 always zeroes the concept, whatever the credit
                        ' type.
                        mConcepto_56.Total = 0
                    End If
                End If
            End With


        Catch exc As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & exc.Message)
        End Try
    End Function
#Region " Infonavit "
    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3. When all three are
    ''' zero, the existing total is kept rather than set to 0, unlike concept 56.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch exc As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule as 56A for concept 56C; all-zero captures leave the total unchanged.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
        Catch exc As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & exc.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' The optional captured total is treated as fully exento, the reverse of 53A, 53B and 55A.
    ''' </summary>
    Public Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("57A").Capturado Then .Item("57A").Total = .Item("57A").Cap1
                .Item("57A").Exento = .Item("57A").Total
                .Item("57A").Gravado = 0
            End With
        Catch exc As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & exc.Message)
        End Try
    End Function


#Region " Cuotas Sindicales "

    ''' <summary>
    ''' Concept 58 is reset to 0 first, so any path that assigns nothing leaves 0. Outside capture,
    ''' a value is produced only for weekly-category periods ("S" first letter) and "S" workers
    ''' whose 46A to 46D totals sum to zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mBaseCalculo As Double
                .Item("58").Total = 0

                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    If Mid(mPERIODO_.Categoria, 1, 1) = "S" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If .Item("46A").Total + .Item("46B").Total + .Item("46C").Total + .Item("46D").Total = 0 Then
                                ' A nonzero CuotaSindPuesto multiplies the earnings base directly,
                                ' with no division by 100: a base of 2000 and 0.01 gives 20. A
                                ' zero CuotaSindPuesto falls back to the flat CuotaSindicalMonto.
                                If mTRABAJADOR.CuotaSindPuesto <> 0 Then
                                    mBaseCalculo = .Item("01").Total + .Item("02").Total + .Item("20").Total
                                    mBaseCalculo += .Item("02A").Total + .Item("02B").Total + .Item("02C").Total
                                    mBaseCalculo += .Item("02D").Total + .Item("02E").Total + .Item("02F").Total
                                    mBaseCalculo += .Item("02G").Total + .Item("02H").Total + .Item("02I").Total
                                    mBaseCalculo += .Item("02J").Total + .Item("02K").Total
                                    .Item("58").Total = mBaseCalculo * mTRABAJADOR.CuotaSindPuesto
                                Else
                                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 wins, and a captured 0 gives 0. Otherwise the flat InscripcionSindical
    ''' applies only to "S" workers with no annual PERC accumulation yet; any other case leaves the
    ''' existing total, since there is no reset here.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' VB And does not short-circuit, so the annual PERC lookup runs even when the
                    ' worker category is not "S".
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If

            End With
        Catch exc As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & exc.Message)
        End Try
    End Function

#End Region

End Class
