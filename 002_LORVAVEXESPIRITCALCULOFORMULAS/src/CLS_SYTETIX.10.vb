' Runs the payroll calculations for one worker in one period, with one entry point each for
' regular payroll, aguinaldo, fondo de ahorro and PTU. Each entry point calls a fixed sequence of
' concept routines: day counts, then perceptions, then the PERC/EXEN/PGR1 totals, then tax and
' deductions, then the DEDU, CHEQ and DOS_POR_CIENTO totals. All routines read and write the
' shared mCONCEPTOS collection by concept code, so a routine that uses another's result must stay
' after it. In regular payroll, a positive SUNE total starts an iterative search that sizes
' concept "50" until the computed net is close to SUNE, and then tops up concept "82". Exceptions
' are caught and shown in a message box instead of being passed to the caller.
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DEFRAMEWORK

Partial Public Class CLS_SYTETIX : Implements I_FORMULARIO
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' Payroll runs when the worker is flagged for calculation or when incapacity days are
            ' at least the worked days, so a fully incapacitated worker is still processed here.
            ' The other three entry points check only CalcularNomina. VB's Or evaluates both
            ' sides, so both properties are read even when the flag is True.
            If (mTRABAJADOR.CalcularNomina = True Or mTRABAJADOR.DiasIncapacidad >= mTRABAJADOR.DiasTrabajados) Then

                ' The day-count routines run before any perception routine. They write their
                ' results into mCONCEPTOS, and the p_ routines called after them receive the same
                ' collection.
                c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASS_DiasSuspensionoCastigo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNETO_DiasNetos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The "N" string is passed unchanged to this routine and to several others below
                ' (prima dominical, fnAplicaPercepciones, the ISPT projection with subsidy). Keep
                ' it consistent if one call site changes.
                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
                p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04_FondoAhorroDic(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_06_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06A_PermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_06C_Suspension(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_07_IncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_07B_IncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_07C_IncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_10_HorasExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                p_12_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_13_Gratificaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RetroActivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")

                p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_PremioProduccion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_29_OtrasPercep(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '41A  Premio Asistencia
                p_41A_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_46_Ajuste_Neto_Ant(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs after every individual perception routine and receives all collections,
                ' including saldos, horas extras and manual concepts.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                ' The perception, exempt and taxable totals must be computed here, after all
                ' perceptions are set and before the tax and deduction routines that follow.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs after the totals so that it sees the current perception figures, and before
                ' ISPT and the individual deductions.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ' A trimmed Tabla_Ispt of "99" selects one of three ISPT variants through
                ' gPARAMS02.ISPTProyectaPeriodo. Any parameter value other than 1, 2 or 3 runs no
                ' ISPT routine in this branch. Every other table value uses d_51_ISPT_SegunTabla.
                ' The same selection is repeated each time the tax has to be recomputed below.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then 'Proyeccion Aguinaldo, Vacaciones, Prima Vacacional, Bono Produc

                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' The deduction routines run after ISPT and in this order, all writing into the
                ' same collection.
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_53_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                d_54D_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_SOLO_POR_AYUDAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_61_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_66A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_73_SUELDOPAGADODEMAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                d_AJUS_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' Provisions are calculated after all deductions and before the final totals.
                c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Perceptions are re-totalled after provisions and deductions so that DEDU, CHEQ
                ' and DOS_POR_CIENTO are computed from current figures.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' These two accumulators are declared outside the If but are only used inside its
                ' first branch.
                Dim mTOT_PERC As Double
                Dim mTOT_DED As Double
                ' The net adjustment runs only when SUNE is positive and concept "50"'s Cap3
                ' differs from it. Cap3 is set to the SUNE total at the end of the adjustment.
                ' Because of that, a later run with the same SUNE value goes to the Else branch,
                ' which zeroes concept "50", and the check after the If then also zeroes SUNE.
                If mCONCEPTOS("SUNE").Total > 0 And Not (mCONCEPTOS("50").Cap3 = mCONCEPTOS("SUNE").Total) Then

                    Dim mPERC_001 As Double = 0
                    Dim mPERC_999 As Double = 0
                    ' Splits totalizing perceptions ("P" with Totaliza) by sign. For example,
                    ' totals 1000, 200 and -50 give mPERC_001 = 1200 and mPERC_999 = 50. A zero
                    ' total falls in the Else branch and adds nothing.
                    For Each ITEM_CP As CLS_CONCEPTO In mCONCEPTOS
                        If ITEM_CP.TipoConcepto.Trim = "P" And ITEM_CP.Totaliza = True Then
                            If ITEM_CP.Total > 0 Then
                                mPERC_001 = mPERC_001 + ITEM_CP.Total
                            Else
                                mPERC_999 = mPERC_999 - ITEM_CP.Total
                            End If
                        End If
                    Next

                    ' The tolerance: iteration stops once the computed net is within 0.1 of the
                    ' SUNE total.
                    Dim mMAXIMO_NETO_PESOS As Double = 0.1
                    Dim mTOT1 As Double
                    Dim mTOT2 As Double
                    Dim mTOT3 As Double
                    Dim mTOT4 As Double
                    Dim mTOT5 As Double
                    Dim mTOT6 As Double
                    Dim mDIFERENCIA_NETO As Double
                    Dim mPERCEPCIONES_CAPTURADO As Double
                    Dim mDEDUCCIONES_CAPTURADO As Double

                    mPERCEPCIONES_CAPTURADO = mCONCEPTOS("PERC").Total
                    ' mTOT6 is always DEDU minus itself, so mTOT3 equals the DEDU total. mTOT5
                    ' reduces to the PERC total. The net therefore works out to mTOT_DED = PERC -
                    ' mPERC_999 - DEDU.
                    mTOT4 = (mPERC_001 - mPERCEPCIONES_CAPTURADO)

                    mDEDUCCIONES_CAPTURADO = mCONCEPTOS("DEDU").Total
                    mTOT6 = (mCONCEPTOS("DEDU").Total - mDEDUCCIONES_CAPTURADO)

                    mTOT3 = (mCONCEPTOS("DEDU").Total - mTOT6)

                    mTOT5 = mPERC_001 - mTOT4
                    mTOT1 = mTOT5 - mPERC_999
                    mTOT_DED = mTOT1 - mTOT3

                    ' This is the first estimate of the amount concept "50" must add. For example,
                    ' PERC 1200, mPERC_999 50 and DEDU 300 give a net of 850. With SUNE at 1000,
                    ' mTOT2 is 150.
                    mTOT2 = mCONCEPTOS("SUNE").Total - mTOT_DED

                    mDIFERENCIA_NETO = mCONCEPTOS("SUNE").Total - mTOT_DED
                    mTOT_PERC = mTOT2
                    ' When the computed net already exceeds SUNE, the gap is negative and is
                    ' clamped to 0. Concept "50" then gets only its Cap2 amount.
                    mTOT_PERC = IIf(mTOT_PERC < 0, 0, mTOT_PERC)

                    ' Total and Gravado get the same amount, so the whole adjustment is treated as
                    ' taxable in the totals recomputed below.
                    mCONCEPTOS("50").Total = mTOT_PERC + mCONCEPTOS("50").Cap2
                    mCONCEPTOS("50").Gravado = mTOT_PERC + mCONCEPTOS("50").Cap2

                    ' Each pass recomputes the totals, ISPT and the net-pay totals with the new
                    ' concept "50", because a larger perception raises the tax. The d_ routines
                    ' other than ISPT are not called again inside this loop. The loop ends when
                    ' the net is not positive or the remaining gap is at most 0.1, including when
                    ' the net overshoots SUNE.
                    While mTOT_DED > 0 And mDIFERENCIA_NETO > mMAXIMO_NETO_PESOS

                        c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        If mPERIODO.Tabla_Ispt.Trim = "99" Then 'Proyeccion Aguinaldo, Vacaciones, Prima Vacacional, Bono Produc
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        mPERC_001 = 0
                        mPERC_999 = 0
                        ' This recount must follow the totals recomputation so that it picks up
                        ' the latest concept "50" value.
                        For Each ITEM_CP As CLS_CONCEPTO In mCONCEPTOS
                            If ITEM_CP.TipoConcepto.Trim = "P" And ITEM_CP.Totaliza = True Then
                                If ITEM_CP.Total > 0 Then
                                    mPERC_001 = mPERC_001 + ITEM_CP.Total
                                Else
                                    mPERC_999 = mPERC_999 - ITEM_CP.Total
                                End If
                            End If
                        Next

                        mPERCEPCIONES_CAPTURADO = mCONCEPTOS("PERC").Total
                        mTOT4 = (mPERC_001 - mPERCEPCIONES_CAPTURADO)

                        ' Inside the loop, mTOT1 uses mPERC_001 - mPERC_999 directly. mTOT3 again
                        ' equals the DEDU total, so the net is positive perceptions minus negative
                        ' ones minus deductions, clamped at 0.
                        mTOT1 = mPERC_001 - mPERC_999
                        mDEDUCCIONES_CAPTURADO = mCONCEPTOS("DEDU").Total
                        mTOT6 = (mCONCEPTOS("DEDU").Total - mDEDUCCIONES_CAPTURADO)
                        mTOT3 = (mCONCEPTOS("DEDU").Total - mTOT6)

                        mTOT_DED = mTOT1 - mTOT3
                        mTOT_DED = IIf(mTOT_DED < 0, 0, mTOT_DED)
                        ' mTOT2 accumulates: the remaining gap is added to the previous
                        ' adjustment. For example, if mTOT2 was 150 and the recomputed net is 950
                        ' against SUNE 1000, mTOT2 becomes 200.
                        mTOT2 = (mTOT2 + (mCONCEPTOS("SUNE").Total - mTOT_DED))
                        mTOT2 = IIf(mTOT2 < 0, 0, mTOT2)
                        mDIFERENCIA_NETO = mCONCEPTOS("SUNE").Total - mTOT_DED

                        ' Concept "50" is updated only while the net is positive, still below
                        ' SUNE, and the gap is above the tolerance. An overshoot leaves the
                        ' previous value in place.
                        If mTOT_DED > 0 And mTOT_DED < mCONCEPTOS("SUNE").Total And mDIFERENCIA_NETO > mMAXIMO_NETO_PESOS Then
                            mTOT_PERC = mTOT2
                            mTOT_PERC = IIf(mTOT_PERC < 0, 0, mTOT_PERC)

                            mCONCEPTOS("50").Total = mTOT_PERC
                            mCONCEPTOS("50").Gravado = mTOT_PERC
                        End If

                    End While

                    ' Records the final adjustment in Cap1 and the SUNE target in Cap3, and marks
                    ' the concept as captured. Cap3 is the value the entry condition compares
                    ' against.
                    mCONCEPTOS("50").Cap1 = mCONCEPTOS("50").Total
                    mCONCEPTOS("50").Cap3 = mCONCEPTOS("SUNE").Total
                    mCONCEPTOS("50").Capturado = True

                    ' After the loop, one more recalculation of the totals and ISPT is made, and
                    ' the same gap correction is applied once more. The figures then reflect tax
                    ' computed on the last concept "50" value.
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Tabla_Ispt.Trim = "99" Then 'Proyeccion Aguinaldo, Vacaciones, Prima Vacacional, Bono Produc
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    mPERC_001 = 0
                    mPERC_999 = 0
                    For Each ITEM_CP As CLS_CONCEPTO In mCONCEPTOS
                        If ITEM_CP.TipoConcepto.Trim = "P" And ITEM_CP.Totaliza = True Then
                            If ITEM_CP.Total > 0 Then
                                mPERC_001 = mPERC_001 + ITEM_CP.Total
                            Else
                                mPERC_999 = mPERC_999 - ITEM_CP.Total
                            End If
                        End If
                    Next

                    mPERCEPCIONES_CAPTURADO = mCONCEPTOS("PERC").Total
                    mTOT4 = (mPERC_001 - mPERCEPCIONES_CAPTURADO)

                    mTOT1 = mPERC_001 - mPERC_999
                    mDEDUCCIONES_CAPTURADO = mCONCEPTOS("DEDU").Total
                    mTOT6 = (mCONCEPTOS("DEDU").Total - mDEDUCCIONES_CAPTURADO)
                    mTOT3 = (mCONCEPTOS("DEDU").Total - mTOT6)

                    mTOT_DED = mTOT1 - mTOT3
                    mTOT_DED = IIf(mTOT_DED < 0, 0, mTOT_DED)
                    ' mTOT2 still carries the value accumulated in the loop, so this correction
                    ' adds to it rather than starting over.
                    mTOT2 = (mTOT2 + (mCONCEPTOS("SUNE").Total - mTOT_DED))
                    mTOT2 = IIf(mTOT2 < 0, 0, mTOT2)
                    mDIFERENCIA_NETO = mCONCEPTOS("SUNE").Total - mTOT_DED

                    If mTOT_DED > 0 And mTOT_DED < mCONCEPTOS("SUNE").Total And mDIFERENCIA_NETO > mMAXIMO_NETO_PESOS Then
                        mTOT_PERC = mTOT2
                        mTOT_PERC = IIf(mTOT_PERC < 0, 0, mTOT_PERC)

                        mCONCEPTOS("50").Total = mTOT_PERC
                        mCONCEPTOS("50").Gravado = mTOT_PERC
                    End If

                    ' Recomputes everything again, so that the totals and ISPT match any change
                    ' the correction above made to concept "50".
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Tabla_Ispt.Trim = "99" Then 'Proyeccion Aguinaldo, Vacaciones, Prima Vacacional, Bono Produc
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Sum of the TOTA, TARJ and CHEQ totals, compared against the SUNE target.
                    Dim mPERCEPSUELO As Double = mCONCEPTOS("TOTA").Total +
                                     mCONCEPTOS("TARJ").Total +
                                     mCONCEPTOS("CHEQ").Total

                    ' While that sum exceeds SUNE, the excess is added to concept "82" and only
                    ' the totals are recomputed; ISPT is not called in this loop. For example, a
                    ' sum of 1005 against SUNE 1000 adds 5 to concept "82". The loop ends only
                    ' once the recomputed sum no longer exceeds SUNE.
                    While mPERCEPSUELO > mCONCEPTOS("SUNE").Total
                        mTOT2 = (mPERCEPSUELO - mCONCEPTOS("SUNE").Total)
                        mCONCEPTOS("82").Total += mTOT2

                        c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        mPERCEPSUELO = mCONCEPTOS("TOTA").Total +
                                     mCONCEPTOS("TARJ").Total +
                                     mCONCEPTOS("CHEQ").Total
                    End While
                Else
                    ' Without a positive SUNE target, or when Cap3 already matches it, concept
                    ' "50" is cleared completely. Taxes and totals are then recomputed without it.
                    mCONCEPTOS("50").Cap1 = 0
                    mCONCEPTOS("50").Cap3 = 0
                    mCONCEPTOS("50").Total = 0
                    mCONCEPTOS("50").Gravado = 0
                    mCONCEPTOS("50").Capturado = False

                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    If mPERIODO.Tabla_Ispt.Trim = "99" Then 'Proyeccion Aguinaldo, Vacaciones, Prima Vacacional, Bono Produc
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' Runs after either branch. When no adjustment remains, the Cap fields are
                ' cleared, including Cap2, which feeds the first estimate on a later run, and the
                ' SUNE total is also reset to 0.
                If mCONCEPTOS("50").Total = 0 Then
                    mCONCEPTOS("50").Cap1 = 0
                    mCONCEPTOS("50").Cap2 = 0
                    mCONCEPTOS("50").Cap3 = 0
                    mCONCEPTOS("SUNE").Total = 0
                End If

            Else
                ' Reached only when the worker is not flagged and has fewer incapacity days than
                ' worked days.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch EX As Exception
            ' The error is only displayed. The calculation stops at the failing step, and
            ' mCONCEPTOS keeps whatever partial values were written before it.
            MessageBox.Show("CLS_SYTETIX.ProcesarCalculo : " & EX.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only workers flagged with CalcularNomina are calculated here. The days of aguinaldo are
    ''' computed before the aguinaldo perception and its adjustment, which the totals then use.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try

            If (mTRABAJADOR.CalcularNomina = True) Then

                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_Aguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Totals are computed once so that the deductions that follow see the aguinaldo
                ' figures. PERC is recomputed later with DEDU. No ISPT routine is part of this
                ' sequence.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The final totals run after the deduction adjustment, so the net-pay figures
                ' include it.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Calculates the fund interest and the worker and company liquidations, then the fund loan
    ''' deduction, followed by the totals.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try

            If (mTRABAJADOR.CalcularNomina = True) Then

                p_42A_INT_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_60_PRESTAMO_FA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' In this sequence the exempt total runs before the perception total, and neither
                ' PGR1 nor DOS_POR_CIENTO is recomputed.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The PTU days are computed before the PTU payment, and the payment before its compensation.
    ''' The totals follow, and then the two deductions applied to this payment.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If (mTRABAJADOR.CalcularNomina = True) Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                p_31A_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' These deductions run after the perception totals so that they use the PTU
                ' amounts. The deduction and net-pay totals come after them.
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' As in the other special runs, only CalcularNomina decides. An incapacitated
                ' worker who is not flagged goes here.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

End Class
