' Runs the payroll calculation for one worker through three entry points from
' FORMULAS.I_FORMULARIO: regular payroll, aguinaldo and savings-fund settlement. Each entry point
' calls a fixed sequence of concept routines that all share one mCONCEPTOS collection, looked up
' by codes such as "PERC", "DNOM", "DVAC", "30" and "PGR1". Anything a routine writes to a concept
' is therefore visible to every routine called after it. The helpers in this file fill in totals
' from captured amounts for "P" and "D" concepts, add taxable parts into the PGR accumulators, and
' work out the last anniversary of a start date. Every public and protected method here catches
' its own exceptions and shows them in a message box instead of passing them to the caller.
Imports System.Windows.Forms

Partial Public Class CLS_LORVAVEX
    Implements FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Only touches concepts of type "P" whose Total is still zero. Any amount already set by an
    ''' earlier p_ routine is left as it is, including its Exento and Gravado. For a captured
    ''' concept, Total takes the first non-zero of Cap1, Cap2 and Cap3, so Cap1=0, Cap2=150,
    ''' Cap3=200 gives 150.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' TipoConcepto is trimmed and uppercased, so " p " matches. The zero-Total test
                ' means this step can only fill gaps and never overwrites a computed perception.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            ' A captured concept whose three captures are all zero ends with Total
                            ' 0, the same as an uncaptured one.
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    ' For an uncaptured zero concept this still runs, so both Exento and Gravado
                    ' end at 0.
                    mCONCEPTO.Exento = 0
                    ' ClaseCon must equal "NORMAL" exactly, with no trim and matching case, for
                    ' the total to count as taxable. Any other class gives Gravado 0, and Exento
                    ' is also 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the concept's non-exempt part, Total minus Exento, to the accumulator chosen by
    ''' Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3. Any other value adds nothing. For
    ''' example, Total 1000 with Exento 300 and Reglamento 86 raises PGR2 by 700. The amount is
    ''' added, not assigned, so calling this twice for the same concept counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTO
                Select Case .Reglamento
                    Case 80
                        Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("PGR1")
                        mC.Total = mC.Total + (.Total - .Exento)
                    Case 86
                        Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("PGR2")
                        mC.Total = mC.Total + (.Total - .Exento)
                    Case 79
                        Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("PGR3")
                        mC.Total = mC.Total + (.Total - .Exento)
                End Select
            End With
        Catch ex As Exception
            ' An exception, such as one from a lookup in mCONCEPTOS, stops the addition and is
            ' only shown. The accumulator keeps whatever value it had before.
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Processes every "D" concept, whatever its current Total. There is no zero guard as in
    ''' fnAplicaPercepciones, so a captured deduction is always reset from its captures, and to 0 if
    ''' all three are zero. Uncaptured deductions are passed to the balance routine only when
    ''' AplicaSaldos is True and the concept handles balances. All other uncaptured deductions keep
    ''' their Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal AplicaSaldos As Boolean, _
                                       ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        ' Same priority as for perceptions: Cap1, then Cap2, then Cap3. The first
                        ' non-zero capture wins.
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            ' Reached only for uncaptured concepts, so a captured amount always
                            ' takes priority over a balance-driven one. Operacion is passed
                            ' through unchanged.
                            If mCONCEPTO.IsManejaSaldo Then fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Every "D" concept, captured or not, leaves with Exento and Gravado forced to
                    ' 0.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso that lies at least one whole day before now.
    ''' It first builds the date in the current year and falls back to the previous year otherwise.
    ''' Example: a start of 15/03/2010 checked on 10/06/2024 gives 15/03/2024, while a check on
    ''' 10/03/2024 gives 15/03/2023.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mMes As Integer = FechaIngreso.Month
        Dim mDia As Integer = FechaIngreso.Day
        ' A 29 February start date becomes 28 February when the current year is not a leap year,
        ' because that date cannot be built in such a year.
        Dim m29Feb As Boolean = If(mMes = 2 And mDia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year), True, False)
        Dim mUltimoAniverser As Date
        If m29Feb Then
            ' The date is assembled as day/month/year text and parsed by Convert.ToDateTime under
            ' the current culture. The parse therefore gives this date only where the culture
            ' reads the day first.
            mUltimoAniverser = Convert.ToDateTime(CType(mDia - 1, String) & "/" & CType(mMes, String) & "/" & Date.Now.Year.ToString)
        Else
            mUltimoAniverser = Convert.ToDateTime(CType(mDia, String) & "/" & CType(mMes, String) & "/" & Date.Now.Year.ToString)
        End If
        ' DateDiff by day counts whole days only. If the anniversary is today, the result is 0 and
        ' the code falls through to the previous year, the same as for a future anniversary.
        Dim mDias As Integer = DateDiff(DateInterval.Day, mUltimoAniverser, Date.Now)
        If mDias > 0 Then
            Return mUltimoAniverser
        Else
            ' The leap-year test is repeated for the previous year, because the fallback date is
            ' built in that year.
            Dim m29Feb2 As Boolean = If(mMes = 2 And mDia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year - 1), True, False)
            If m29Feb2 Then
                mUltimoAniverser = Convert.ToDateTime(CType(mDia - 1, String) & "/" & CType(mMes, String) & "/" & CType(Date.Now.Year - 1, String))
            Else
                mUltimoAniverser = Convert.ToDateTime(CType(mDia, String) & "/" & CType(mMes, String) & "/" & CType(Date.Now.Year - 1, String))
            End If
            Return mUltimoAniverser
        End If
    End Function

    ''' <summary>
    ''' Skips the whole calculation when CalcularNomina is False and marks the worker through
    ''' c_NO_CALCULADO_INCAPACITADO instead. When it is True, day counts always run, then amounts
    ''' run if the mode starts with "A", and totals always run last. Calls run strictly in the order
    ''' written. An exception in any step stops all later steps, so the concepts keep the partial
    ''' values set so far.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me

                    ' The day-count routines come first and take only the worker, period and
                    ' concepts. The special-permit routine is the one exception, as it also
                    ' receives the annual, balance and overtime collections.
                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Categoria must trim to exactly "SEMANAL", with matching case, for the
                    ' seventh-day routine to run. The same test gates p_02_SeptimoDia below.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Only the first character of Modo_Operacion is tested. When it is not "A", no
                    ' perception, deduction or provision routine runs, and the routines after this
                    ' block work with the day counts alone.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        If mPERIODO.Categoria.Trim = "SEMANAL" Then .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The overtime routine is the only one here given mHORAsEXTRAS on its own,
                        ' without the annual and balance collections.
                        .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                        .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_16_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' The "N" passed here matches the Operacion value used for the capture and
                        ' balance helpers later in this block.
                        .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Runs after every p_ routine, so captured amounts only fill perceptions
                        ' that those routines left at zero. The "N" is passed in as Operacion.
                        fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        ' c_PERC_PERCEPCIONES_ runs here, before the exempt and taxable-base
                        ' steps. It runs again after the deductions, so both calls see the
                        ' concepts as they stand at that moment.
                        .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .d_60_COSTO_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' The whole deduction block, including captured and balance-driven
                        ' deductions, runs only when PERC is non-zero and either DNOM or DVAC is
                        ' non-zero. For example, PERC 5000, DNOM 0 and DVAC 3 runs the block,
                        ' while PERC 0 skips it. When skipped, deduction concepts keep the values
                        ' they came in with. And and Or do not short-circuit, so all three lookups
                        ' are always evaluated.
                        If mCONCEPTOS.Item("PERC").Total <> 0 And (mCONCEPTOS.Item("DNOM").Total <> 0 Or mCONCEPTOS.Item("DVAC").Total <> 0) Then

                            ' AplicaSaldos is True here, so uncaptured deductions that handle
                            ' balances are sent to the balance routine. This happens before any
                            ' tax or other deduction routine runs.
                            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                            ' A table code of "99" selects one of three routines by
                            ' ISPTProyectaPeriodo, 1, 2 or 3. Any other parameter value runs none
                            ' of them. Every other table code uses d_51_ISPT_SegunTabla.
                            If mPERIODO.Tabla_Ispt.Trim = "99" Then
                                Select Case gPARAMS02.ISPTProyectaPeriodo
                                    Case 1 : .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 2 : .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 3 : .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                End Select
                            Else
                                .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            End If
                            ' These ISR routines run after whichever tax routine was chosen above,
                            ' whatever the table code.
                            .d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            ' The annual adjustment runs after all the ISR routines above and
                            ' before d_52_Imss.
                            .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            .d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                            .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            .d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            .d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            .d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End If

                        ' The provision routines sit outside the deduction guard. They run in mode
                        ' "A" even when PERC, or both DNOM and DVAC, are zero.
                        .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' In this entry point c_DOS_POR_CIENTO_SN_ runs before the final totals.
                        ' In the aguinaldo entry point it runs after them.
                        .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If
                    ' These three run in every mode whenever CalcularNomina is True. They are the
                    ' last calls, so they see every amount written above.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_LORVAVEX.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Computes concept 30 and the taxable base, then chooses the tax routine from concept "30"'s
    ''' Reglamento, deducts pension and savings-box items, and recomputes the totals. Workers with
    ''' CalcularNomina False are marked through c_NO_CALCULADO_INCAPACITADO, as in the payroll entry
    ''' point.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' Totals and the taxable base are computed right after p_30_AGUINALDO_, so the
                    ' tax routines below see them.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' With Reglamento 80, the routine is chosen by ISPTProyectaPeriodo just as for
                    ' table "99" in payroll. With 86, d_51x_REGLAMENTO_86_ runs. Any other value
                    ' computes no tax on concept 30. These are the same codes that
                    ' fnREGLAMENTO_IMPUESTOS sends to PGR1 and PGR2.
                    If mCONCEPTOS.Item("30").Reglamento = 80 Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1 : .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2 : .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3 : .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then
                        .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Runs whatever the Reglamento value, after the tax step.
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Here the routine runs after PERC, DEDU and CHEQ have been recomputed. It
                    ' therefore sees final totals, unlike in the payroll entry point.
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_LORVAVEX.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Computes the worker and company savings-fund refunds and the settlement concept, then
    ''' recomputes totals and the taxable base. Unlike the other two entry points, a worker with
    ''' CalcularNomina False gets no call to c_NO_CALCULADO_INCAPACITADO, and the concepts are left
    ''' untouched.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    ' The worker refund runs before the company refund, and both run before the
                    ' p_44Z_ settlement routine.
                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_PERC_PERCEPCIONES_ runs a second time here, after the exempt and
                    ' taxable-base steps. This is the same pattern as in the aguinaldo entry
                    ' point.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            End If
        Catch ex As Exception
            ' An exception from any step stops all later steps and is only shown in a message box,
            ' so the totals may stay partly computed.
            MessageBox.Show("CLS_LORVAVEX.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
End Class
