' Calculates one worker's payroll results for several kinds of period by running fixed sequences
' of concept routines over a concept collection that they all share. Each ProcesarCalculo entry
' point first checks the worker's CalcularNomina flag, then calls its routines in a set order.
' Later steps read the concept totals that earlier steps leave in the collection, so that order is
' part of the result. The regular payroll path fills day counts, then earnings, and computes
' deductions and tax only when both earnings and payable days are present. fnUltimoAniversario
' works out the latest past anniversary of a date, and each entry point catches its own errors and
' shows them in a message box instead of passing them on.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.MODULOS
Imports LORVAVEX.ESPIRIT.LOGICA.MODULOS
Imports LORVAVEX.ESPIRIT.clases

Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Prepares every deduction concept (TipoConcepto "D", compared trimmed and upper-cased) before
    ''' the individual deduction routines run. A captured concept takes its Total from the first
    ''' nonzero capture field. An uncaptured one is handed to the balance routine only when
    ''' AplicaSaldos is True and the concept keeps a balance. ProcesarCalculoNomina calls this with
    ''' True and "N".
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
         ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mCON As CLS_CONCEPTO
            ' Concepts of any other type are passed over untouched. This is why percepciones keep
            ' the values the earnings routines gave them.
            For Each mCON In mCONCEPTOS
                If mCON.TipoConcepto.Trim.ToUpper = "D" Then

                    ' A manual capture takes priority over balance handling. The balance routine
                    ' is never called for a captured concept, even if it keeps a balance.
                    If mCON.Capturado = True Then
                        ' The first nonzero capture wins, checked in the order Cap1, Cap2, Cap3.
                        ' For example, Cap1=0, Cap2=150, Cap3=200 gives Total=150. When all three
                        ' are zero the Total is reset to 0, so a value from an earlier pass cannot
                        ' survive.
                        If mCON.Cap1 <> 0 Then
                            mCON.Total = mCON.Cap1
                        ElseIf mCON.Cap2 <> 0 Then
                            mCON.Total = mCON.Cap2
                        ElseIf mCON.Cap3 <> 0 Then
                            mCON.Total = mCON.Cap3
                        Else
                            mCON.Total = 0
                        End If
                    Else
                        If AplicaSaldos = True Then
                            If mCON.IsManejaSaldo = True Then
                                ' The Operacion string and the balance collection are passed
                                ' through unchanged. The called routine works on this concept
                                ' object directly.
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCON, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Both the exempt and taxable parts are cleared for every deduction concept,
                    ' whichever branch ran above. Deductions therefore never add to the exempt or
                    ' taxable sums.
                    mCON.Exento = 0
                    mCON.Gravado = 0

                End If
            Next

        Catch Ex As Exception
            ' An exception ends the loop at the failing concept, and the concepts after it are
            ' left as they were. The error is only shown, so the caller goes on with its next
            ' steps.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls strictly before the current
    ''' day: this year's anniversary if it has already passed, otherwise last year's. For example,
    ''' with a hire date of 15/3/2010 and a current date of 20/6/2024, the result is 15/3/2024. With
    ''' a current date of 10/3/2024, the result is 15/3/2023.
    ''' </summary>
    Public Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim dif As Integer
        Dim mFECHA As Date
        Dim msFECHA As String
        Dim mMES As Integer = FechaIngreso.Month
        Dim mDIA As Integer = FechaIngreso.Day
        ' A 29 February hire date is moved to 28 February when the current year is not a leap
        ' year, so that the built date exists.
        If (mMES = 2 And mDIA = 29) AndAlso (DateTime.IsLeapYear(Date.Now.Year) = False) Then
            msFECHA = (mDIA - 1) & "/" & mMES & "/" & (Date.Now.Year.ToString)
        Else
            ' The date is built as day/month/year text and parsed by Convert.ToDateTime, which
            ' reads it under the current thread culture.
            msFECHA = mDIA & "/" & mMES & "/" & (Date.Now.Year.ToString)
        End If

        mFECHA = Convert.ToDateTime(msFECHA)

        ' DateDiff by Day counts calendar-day boundaries from midnight of the built date. On the
        ' anniversary day itself it returns 0.
        dif = DateAndTime.DateDiff(DateInterval.Day, mFECHA, Date.Now, )

        ' Only a positive difference counts as passed. On the exact anniversary day, dif is 0 and
        ' the previous year's date is returned instead.
        If dif > 0 Then
            Return mFECHA
        Else
            ' The leap-year test is repeated for the previous year, because the fallback date lies
            ' in that year.
            If (mMES = 2 And mDIA = 29) AndAlso (DateTime.IsLeapYear(Date.Now.Year - 1) = False) Then
                msFECHA = (mDIA - 1) & "/" & mMES & "/" & (Date.Now.Year - 1)
            Else
                msFECHA = mDIA & "/" & mMES & "/" & (Date.Now.Year - 1)
            End If

            Return Convert.ToDateTime(msFECHA)

        End If
    End Function

    ''' <summary>
    ''' Full regular-payroll run for one worker. Day-count concepts are filled first, and earnings
    ''' are computed only in operating mode "A". Deductions run only when the earnings and days gate
    ''' passes, and the summary totals are refreshed at the end whatever the mode. A worker whose
    ''' CalcularNomina flag is False goes only to the not-calculated routine.
    ''' </summary>
    Public Sub ProcesarCalculoNomina _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
         Implements I_FORMULARIO.ProcesarCalculoNomina
        ' A single Try covers the whole sequence. Any failure stops the remaining steps for this
        ' worker and is shown as a message, not rethrown.
        Try
            If (mTRABAJADOR.CalcularNomina = True) Then
                '  Llamar a procesos longitudinales
                '      Cada proceso verificará si calcula el Concepto
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The day-count routines run before any money concept, because the earnings
                ' routines further down are positioned to read the counts they leave in the
                ' collection.
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The category is trimmed but not case-folded. Only the exact text "SEMANAL" adds
                ' the seventh-day concepts, here and again at the two later checks.
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                '------------------------------
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    ' Everything from here up to the provisions runs only when the first character
                    ' of gPARAMS02.Modo_Operacion is "A". In any other mode, the run goes straight
                    ' from the day counts to the closing totals.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If
                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_20F_VACACIONES_ANTICIPADAS(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    If (mPERIODO.Categoria.Trim = "SEMANAL") Then
                        p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES,
                                                     mSALDOS, mHORAsEXTRAS)
                    End If
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The percepcion pass and the three total routines after it come last among
                    ' the earnings calls. The gate below reads the PERC total they are positioned
                    ' to produce.
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The deduction block is entered only when PERC is nonzero and either DNOM or
                    ' DVAC is nonzero. For example, PERC=5000 with DNOM=0 and DVAC=3 still
                    ' deducts, but PERC=0 skips every deduction. All three Item lookups are
                    ' evaluated every time, because the operators are And and Or rather than the
                    ' short-circuit forms.
                    If (mCONCEPTOS.Item("PERC").Total <> 0) And ((mCONCEPTOS.Item("DNOM").Total <> 0) Or (mCONCEPTOS.Item("DVAC").Total <> 0)) Then
                        '  Si hay nómina entonces se procede a deducir                
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS,
                                                   mHORAsEXTRAS, True, "N")
                        ' Tax table "99" chooses the tax method from
                        ' gPARAMS02.ISPTProyectaPeriodo. Any value other than 1, 2 or 3 runs no
                        ' tax routine at this point. Every other table code uses the table-based
                        ' routine.
                        If (mPERIODO.Tabla_Ispt.Trim = "99") Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        ' After the main tax routine, the indemnity, annual-adjustment and rule-86
                        ' tax routines run, followed by the remaining deductions in fixed order.
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    'Si hay Nomina

                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The provisions run in mode "A" whether or not the deduction gate passed, so
                    ' employer provisions are still calculated for a worker with no earnings.
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' PERC is calculated a second time after the deductions. DEDU and the net routine
                ' that follow are positioned after every deduction, so they see the final values.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' No calculado
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch Ex As Exception
            MessageBox.Show("CLS_PELRIRIO.ProcesarCalculo : " + Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Year-end bonus run. Concept "30" is computed first and the earnings totals are refreshed.
    ''' The Reglamento value of concept "30" then decides the tax path: 80 uses the method chosen by
    ''' ISPTProyectaPeriodo, without the tax-table check used in regular payroll, and 86 uses the
    ''' rule-86 routine. Any other Reglamento value runs neither tax routine.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
          Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If (mTRABAJADOR.CalcularNomina = True) Then
                ' This run has no earnings-and-days gate. The deductions below run whenever the
                ' worker is flagged for calculation.
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If (mCONCEPTOS.Item("30").Reglamento = 80) Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End Select
                ElseIf (mCONCEPTOS.Item("30").Reglamento = 86) Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' The annual adjustment, pension and savings-fund loan deductions run after tax in
                ' every Reglamento case. The closing totals are then recomputed, followed by the
                ' two-percent routine.
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Workers not flagged for calculation are handed to the not-calculated routine, as
                ' in regular payroll.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch Ex As Exception
            MessageBox.Show("CLS_PELRIRIO.ProcesarCalculoAguinaldo : " + Ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Savings-fund payout run. The worker and employer refund concepts are computed before the
    ''' settlement concept, then the earnings and summary totals are refreshed. No tax or other
    ''' deduction routine is called here.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
          Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' There is no Else branch here, so a worker who is not flagged for calculation gets no
            ' call at all, unlike the other full runs.
            If (mTRABAJADOR.CalcularNomina = True) Then
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is recalculated just before DEDU and the net routine, in the same way as
                ' the closing step of regular payroll.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch Ex As Exception
            MessageBox.Show("CLS_PELRIRIO.ProcesarCalculoFondoAhorro : " + Ex.Message)
        End Try
    End Sub
    '*************************************************************************************************
    '   Procesamiento para calcular la PTU.
    Public Sub ProcesarCalculoPTU _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
         Implements I_FORMULARIO.ProcesarCalculoPTU
        ' Profit-sharing run. The payment concept is computed and the earnings totals are
        ' refreshed, then the rule-86 PTU tax variant and the pension deduction are applied.
        ' Unlike the other runs, this path does not call the taxable-earnings routine.
        Try
            If (mTRABAJADOR.CalcularNomina = True) Then
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Tax for this run always goes through the PTU-specific rule-86 routine, whatever
                ' the period's tax table or ISPTProyectaPeriodo.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch Ex As Exception
            MessageBox.Show("CLS_PELRIRIO.ProcesarCalculoPTU : " + Ex.Message)
        End Try
    End Sub


    '-------------------------------------------------------------------------------------------------
    '   Procesa periodo ESPECIAL
    Public Sub ProcesarCalculoPeriodoEspecial _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
            Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        ' Special-period run built on concept "29". The Reglamento value of concept "29" chooses
        ' the tax path: 80 follows the same table "99" or table-based split as regular payroll,
        ' and 86 uses the rule-86 routine. A worker who is not flagged for calculation gets no
        ' call.
        Try
            If (mTRABAJADOR.CalcularNomina = True) Then
                '  Cada proceso verificará si calcula el Concepto
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Any Reglamento other than 80 or 86 skips tax entirely. The pension deduction and
                ' the closing totals still run.
                If (mCONCEPTOS.Item("29").Reglamento = 80) Then
                    If (mPERIODO.Tabla_Ispt.Trim = "99") Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf (mCONCEPTOS.Item("29").Reglamento = 86) Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' DEDU, the net routine and the two-percent routine run after pension, which keeps
                ' the same order as in the aguinaldo and PTU runs.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch Ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " + Ex.Message)
        End Try
    End Sub

    '-------------------------------------------------------------------------------------------------
    '   Procesa periodo de CONTINGENCIA CONCEPTOS

    Public Sub ProcesarCalculoContingencia _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If (mTRABAJADOR.CalcularNomina = True) Then
            End If
        Catch Ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " + Ex.Message)
        End Try
    End Sub



    Public Sub ProcesarCalculoEspecial2 _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If (mTRABAJADOR.CalcularNomina = True) Then
            End If
        Catch Ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " + Ex.Message)
        End Try
    End Sub

End Class
