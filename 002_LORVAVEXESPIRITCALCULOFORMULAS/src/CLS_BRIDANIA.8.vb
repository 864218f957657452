' Implements the I_FORMULARIO entry points ProcesarCalculoNomina, ProcesarCalculoAguinaldo,
' ProcesarCalculoFondoAhorro, ProcesarCalculoPTU and ProcesarCalculoPeriodoEspecial for one worker
' and one period. Each entry point checks mTRABAJADOR.CalcularNomina and then runs a fixed
' sequence of c_, p_ and d_ routines on Me. All the routines share one mCONCEPTOS collection, read
' by keys such as "PERC", "DNOM", "29" and "30". A sequence runs p_ routines, then perception
' totals with exempt and taxed parts, then the tax and d_ routines, then final totals and
' c_CHEQ_NOMINA_ELECTRONICA2_. Exceptions are shown in a message box and not rethrown.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_CTRL_NOMINA
Imports LORVAVEX.ESPIRIT.ENTIDADES.SAT_CFDI_DOCTOS_Entity
Imports LORVAVEX.ESPIRIT.ENTIDADES.SAT_CFDI_NOMINA_Entity
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_BRIDANIA

    Implements I_FORMULARIO

    ''' <summary>
    ''' The c_ routines run whenever CalcularNomina is true. The p_ and d_ routines run only when
    ''' the operation mode starts with "A". The closing c_PERC_PERCEPCIONES_, c_DEDU_DEDUCCIONES_
    ''' and c_CHEQ_NOMINA_ELECTRONICA2_ calls run in both cases, so in any other mode the totals
    ''' come from the c_ routines alone.
    ''' </summary>
    Public Sub ProcesarCalculoNomina _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
     ) Implements I_FORMULARIO.ProcesarCalculoNomina

        ' An exception in any routine stops the remaining steps at that point, and nothing here
        ' undoes the routines that already ran.
        Try

            ' Workers with CalcularNomina false skip every calculation and get only
            ' c_NO_CALCULADO_INCAPACITADO in the Else branch.
            If mTRABAJADOR.CalcularNomina Then

                ' With Me only shortens the calls, and every routine receives the same mCONCEPTOS
                ' instance. Each step therefore works on whatever the earlier steps left in it, so
                ' moving a call changes what it sees.
                With Me

                    ' These c_ routines take only worker, period and concepts. The one exception
                    ' is c_DPE_DiasPermisoEspecial, which also receives annual concepts, balances
                    ' and overtime.
                    Call .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_DNOM_DiasDeNomina follows every other day routine in this block. A routine
                    ' inserted below it would run after it and not before.
                    Call .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Trim lets a padded category still equal "SEMANAL". Periods that don't match
                    ' get neither c_SEPD_SeptimoDia here nor p_02_SeptimoDia further down.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        Call .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Only the first character of gPARAMS02.Modo_Operacion is tested, so "A" or
                    ' any value starting with "A" enables the perception and deduction routines.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                        '============================================================================
                        'PERCEPCIONES
                        '============================================================================
                        Call .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' This uses the same weekly test as above, so p_02_SeptimoDia runs only in
                        ' periods where c_SEPD_SeptimoDia also ran.
                        If mPERIODO.Categoria.Trim = "SEMANAL" Then Call .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Call .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Call .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Call .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Call .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Call .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                        ' The routines from here to p_29 take only worker, period and concepts.
                        ' The exception is p_21_PRIMA_VACACIONAL_, which also gets mANUALES.
                        Call .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_16_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        Call .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        Call .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' p_42_FondoAhorro is the only p_ routine given a trailing "N". The same
                        ' flag goes to fnAplicaPercepciones and fnAplicaSaldoSyDeducciones below.
                        Call .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")


                        Call .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        Call .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Although prefixed c_, this routine sits inside the "A" block. It runs
                        ' after the individual perceptions and before p_50_AJUSTE_SUELDOS_NETOS_.
                        Call .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' This call has no With prefix, so it resolves to a member of this class
                        ' or of an imported module. It runs after every p_ routine and before the
                        ' perception total.
                        Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        ' This is the first perception total of the run. The exempt and taxed
                        ' routines below, and the PERC check before the deductions, all come after
                        ' it.
                        Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        ' d_53_VALES_DESPENSA_ and d_60_COSTO_SOCIAL_ run before the condition
                        ' below, so they apply even when it later skips the other deductions.
                        Call .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        Call .d_60_COSTO_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' Deductions apply only when the PERC total is nonzero and DNOM or DVAC is
                        ' nonzero. For example, PERC 0 skips them, PERC 1500 with DNOM 0 and DVAC
                        ' 3 applies them, and PERC 1500 with both at 0 skips them. And does not
                        ' short-circuit, so all three keys are looked up every time.
                        If (Not mCONCEPTOS("PERC").Total = 0) And
                            (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then
                            ' This call runs first in the block, with True and "N", ahead of the
                            ' individual d_ routines.
                            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                            Call .d_52S_COSTOPREVSOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            ' d_54_FONDO_AHORRO_ takes mSALDOS before mANUALES, which is the
                            ' reverse of the neighbouring calls.
                            Call .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                            Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Call .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Call .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Call .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Call .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Call .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                            Call .d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Call .d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            Call .d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            Call .d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                    End If

                    '===================================================================================
                    ' PERCEPCIONES - DEDUCCIONES
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Perceptions are totalled again just above, after the deductions, and
                    ' deductions are totalled here. Both calls run in every mode, so these are the
                    ' totals c_CHEQ_NOMINA_ELECTRONICA2_ works from.
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' In every entry point here this call follows the perception and deduction
                    ' totals.
                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The message names the class and method. Because the exception is swallowed, the
            ' caller continues, and mCONCEPTOS keeps whatever the steps before the failure wrote.
            MessageBox.Show("CLS_BRIDANIA.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' p_30_AGUINALDO_ is the only perception. It is followed by totals, the tax routine chosen by
    ''' concept "30", d_51D_AjusteAnualIspt in every case, two deductions and the final totals.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
     ) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

        Dim contador As Integer
        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me

                    Call .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    ' c_PERC_PERCEPCIONES_ runs here and again after the deductions, as in
                    ' ProcesarCalculoNomina.
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The Reglamento of concept "30" picks the tax routine: 80 defers to
                    ' gPARAMS02.ISPTProyectaPeriodo, 86 uses d_51x_REGLAMENTO_86_, and any other
                    ' value calls none. Under 80, a parameter outside 1 to 3 also calls none. For
                    ' example, Reglamento 80 with parameter 2 runs d_51_ISPT_Proyecta.
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Call .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Call .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Call .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    ElseIf (mCONCEPTOS("30").Reglamento = 86) Then
                        Call .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                    'AJUSTE ANUAL DE ISPT
                    Call .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' After the tax steps only d_55_PENSION_ALIMENTICIA_ and
                    ' d_63_PRES_CAJA_AHORRO_ are applied, and none of the ordinary payroll
                    ' deductions.
                    Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_DOS_POR_CIENTO_SN_ runs after c_CHEQ_NOMINA_ELECTRONICA2_, and only in the
                    ' Aguinaldo, PTU and special-period sequences.
                    Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_BRIDANIA.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The worker part, the company part and p_44Z_LIQFAEMPTRAB_ run first, then the totals. No d_
    ''' routine is called, so c_DEDU_DEDUCCIONES_ totals only what earlier steps left in mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
     ) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro


        Try

            ' There is no Else branch here, so a worker with CalcularNomina false gets no call at
            ' all, not even c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                With Me

                    ' The worker part runs before the company part, and p_44Z_LIQFAEMPTRAB_ runs
                    ' after both.
                    Call .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_44Z_LIQFAEMPTRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This is the second perception total, following the exempt and taxed
                    ' routines, with no deduction step in between.
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_BRIDANIA.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' The tax step is always d_51x_REGLAMENTO_86_PTU_, with no Reglamento check and no
    ''' c_PGR1_PERCEPCION_GRAVADA_ call.
    ''' </summary>
    Public Sub ProcesarCalculoPTU _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
     ) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try

            If mTRABAJADOR.CalcularNomina Then

                With Me

                    Call .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Perceptions are totalled only once in this sequence, before the tax step,
                    ' and not again here.
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_BRIDANIA.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' p_29_OTRAS_PERCEPCIONES_ is the only perception, and concept "29" selects the tax routine.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
     ) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial


        Dim contador As Integer
        Try

            ' As in ProcesarCalculoFondoAhorro, a false CalcularNomina leads to no call at all.
            If mTRABAJADOR.CalcularNomina Then

                With Me
                    Call .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Reglamento 80 goes on to the Tabla_Ispt test, 86 uses d_51x_REGLAMENTO_86_,
                    ' and any other value calls no tax routine.
                    If mCONCEPTOS("29").Reglamento = 80 Then

                        ' A trimmed table of "99" hands the choice to
                        ' gPARAMS02.ISPTProyectaPeriodo, where 1, 2 or 3 pick a routine and other
                        ' values call none. Any other table, for example "01", runs
                        ' d_51_ISPT_SegunTabla.
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    Call .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    Call .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    Call .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            End Select
                        Else
                            Call .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                    ElseIf (mCONCEPTOS("29").Reglamento = 86) Then
                        Call .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' d_55_PENSION_ALIMENTICIA_ is the only deduction, and it follows the tax
                    ' step.
                    Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With

            End If

        Catch ex As Exception
            ' Unlike the other handlers, this message carries the method name without the class
            ' name.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try


    End Sub


End Class
