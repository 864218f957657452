' Runs the payroll calculation chains for one worker and one period, one chain per kind of run:
' regular nómina, aguinaldo, fondo de ahorro, PTU and special periods. Every step receives the
' same mCONCEPTOS collection, and the branch conditions read totals and Reglamento values from it
' after the earlier calls have run, so the order of calls inside each method matters. Global
' settings in gPARAMS02 choose the operating mode and the ISPT routine. Each entry point runs only
' when mTRABAJADOR.CalcularNomina is true. Exceptions are caught and shown in a message box, never
' rethrown to the caller. Option Strict Off allows implicit narrowing conversions and late binding
' throughout.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Regular payroll chain. Day-count calls always run first. Payments, taxes, deductions and
    ''' provisions run only in operating mode "A". Final totals and the cheque step run in every
    ''' mode for a worker with CalcularNomina set.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' An exception in any step skips every later step, including the final totals, and leaves
        ' mCONCEPTOS as far as it got.
        Try

            ' When false, no day counts or payments are computed; only c_NO_CALCULADO_INCAPACITADO
            ' runs for this worker.
            If mTRABAJADOR.CalcularNomina Then

                'DIAS FALTA INJUSTIFICADA
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS PERMISO POR PATERNIDAD
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS INCAPACIDAD
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS DE INCAPACIDAD POR MATERNIDAD
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS INCAPACIDAD POR RIESGO DE TRABAJO 
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERMISO SOLIDARIO
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERMISO SIN SUELDO
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'RETARDO
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS SUSPENDIDOS

                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS AUSENTISMOS
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS PERMISO ESPECIAL 
                c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                'DIAS PERMISO CON SUELDO
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS DE DESCANSO         
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS DE DESCANSO por vacaciones        
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS VACACIONES    
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS VIGENTES          
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DIAS DE NÓMINA
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Septimo Dia
                If mPERIODO.Categoria.Trim = "SEMANAL" Then
                    ' Categoria is trimmed before the comparison, so trailing spaces in the period
                    ' category still select the weekly-only steps. The same test guards two more
                    ' weekly-only calls further down.
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Only the first character of Modo_Operacion is compared. Any other first
                ' character, or an empty value, skips the whole payment, tax and provision block.
                ' Execution then goes straight to the totals, so the period keeps its day counts
                ' with no payments.
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

                    'SUELDO 
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    'SEPTIMO DIA
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' Runs only for weekly periods, after p_01_Sueldo and before the
                        ' absence-related p_02* calls.
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If


                    'FALTA INJUSTIFICADA
                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'INCAPACIDAD E.G.
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'INCAPACIDAD POR MATERNIDAD
                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'INCAPACIDAD POR RT
                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'PERMISO SOLIDARIO
                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'PERMISO SIN SUELDO
                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'RETARDOS
                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'SUSPENDIDO
                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    '03/11/2014 Se usa para pagar el tiempo no laborado.

                    'PERMISO CON SUELDO
                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'Para los días por permiso de Paternidad
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'Comisiones
                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    'CUARTO EXTRA
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'DIAS PENDIENTES
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    'REMBOLSO INFONAVIT
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    ' Of the payment calls, only this one is passed the overtime collection
                    ' without mANUALES and mSALDOS.
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    'TURNO DOBLE
                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'PRIMA DOMINICAL
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    'VACACIONES
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'Vacaciones pagadas en el Septimo Dia
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' Third weekly-only step. It sits after p_20_VACACIONES_ and before
                        ' p_21_PRIMA_VACACIONAL_.
                        p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    'PRIMA VACACIONAL
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    'PREMIO POR PRODUCTIVIDAD
                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'OTRAS PERCEPCIONRES
                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'PREMIO DE PUNTUALIDAD 03/06/09 R1040
                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'PREMIO DE ASISTENCIA 03/06/09 R1041
                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    'Fondo de Ahorro solo pagos
                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    '=======================================================================================
                    'DESDE AQUI
                    '=======================================================================================

                    'VALES DE DESPENSA
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    '20170705 SUBSIDIO POR INCAPACIDAD, QUINCENA
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '09/01/2019 SE ÑADIO POR QUE NO SE ESTABA GRABANDO EL PAGO DE LA INCAPACIDAD CUANDO ES POR SALDO NEGATIVO
                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    'PERCEPCIONES ====
                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")


                    'PERCEPCIONES -----------------------------------------
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Runs after the first c_PERC_PERCEPCIONES_ and before
                    ' c_PGR1_PERCEPCION_GRAVADA_, so both read the payment concepts produced
                    ' above.
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The condition below reads mCONCEPTOS("PERC").Total, so the totals step above
                    ' must run before the tax branch. VB's And and Or do not short-circuit, so all
                    ' five lookups are evaluated even when PERC is zero. Example: PERC 1500 with
                    ' DNOM 0, DVIG 0, DPEND 0 and DVAC 7 enters the tax and deduction block. PERC
                    ' 1500 with all four day counts at 0 skips it.
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '''-------------------------

                    If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0) Then

                        'Aplica saldos y con ello hace proYecciones de gravables
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        'ISPT===========================================================================================
                        'HASTA AQUI
                        'Calculo de ISPT-------------------------------------

                        '07/09/2013
                        If mPERIODO.Tabla_Ispt.Trim = "99" Then
                            ' Period tables marked "99" pick the ISPT routine from the global
                            ' ISPTProyectaPeriodo setting. The Select has no Case Else, so a value
                            ' other than 1, 2 or 3 computes no ISPT here.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                ' Setting 1 calls the plain d_51_ISPT_ routine.
                                Case 1
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                ' Setting 2 calls the projecting variant.
                                Case 2
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                ' Setting 3 calls the SUBSMen projecting variant, passing the same
                                ' "N" flag that other calls in this chain receive.
                                Case 3
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                            End Select
                        Else
                            ' Any table code other than "99" goes through d_51_ISPT_SegunTabla,
                            ' which receives neither mANUALES nor the projection setting.
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If

                        '02/03/09
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The additional ISR steps run after the main ISPT choice above, in this
                        ' fixed order.
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' In the regular chain this runs on every pass through the block, whatever
                        ' the Reglamento values. The aguinaldo and special-period chains call it
                        ' only when the concept's Reglamento is 86.
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '---------------------------------------------
                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'IMSS deducciones ----------------------------
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                        'VALES DE DESPENSA
                        d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'CUOTA SIND EXTRAORD
                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        'FONDO DE AHORRO 
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                        'PENSION ALIMENTICIA
                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        'INFONAVIT CREDITO 13/07/2018
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' Called immediately after d_56_CreditoInfonavit, so it runs with that
                        ' step's output already in mCONCEPTOS.
                        d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'CUOTA SINDICAL
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        'COMEDOR EMPLEADOS
                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        'SEGURO DE VIDA
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'ANTICIPO DE SUELDO
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        'OTRAS DEDUCCIONES
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'SEGURO DE VIVIENDA  INFONAVIT
                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


                        'RECUPERACION DE RESPONSABILIDADES ANTERIORES
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        '20/07/2013
                        'REPOSICION DE TARJETA GAFETE
                        '13/02/2023
                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'REPOSICION DE TARJETA/VALES.
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        'REPOSICION DE TARJETA/BANCARIA.
                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    'PROVISIONES ---------------------------------------------
                    'IMSS PROVISION
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'INFONAVIT PROVISION
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'AGUINALDO PROVISION
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'VACACIONES PROVISION
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'SAR PROVISION
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'PRIMA DE VACACIONES PROVISION
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '2% S/N
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' Recomputes the totals after all payments and deductions. In mode "A" this is the
                ' second c_PERC_PERCEPCIONES_ call; otherwise it is the only one. The provision
                ' calls above run in mode "A" even when the tax block was skipped.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Deduction totals are gathered only here, after every d_ step has run.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The cheque step comes last, after both totals are in place.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' A worker with CalcularNomina false gets only this step: no day counts, totals or
                ' cheque.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' MessageBox.Show is modal, so the caller waits until the dialog is closed. The error
            ' is not rethrown, so a loop over workers continues with the next one.
            System.Windows.Forms.MessageBox.Show("CLS_CRYSTAL_SYTEFEN.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Aguinaldo chain. The ISPT routine is chosen from the Reglamento of concept "30" instead of
    ''' the period's Tabla_Ispt code used in the regular chain.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Any exception is reported under the "ProcesarCalculoAguinaldo" prefix, and the remaining
        ' steps are skipped.
        Try

            ' The else branch calls the same c_NO_CALCULADO_INCAPACITADO step as the regular
            ' chain.
            If mTRABAJADOR.CalcularNomina Then

                'DIAS AGUINALDO    12
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'AGUINALDO PAGO    30-800     80 renglon 1 de 16        86: 3er renglon de 16
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                '09/10/2009 para que se pueda modificar el aguinaldo despues de realizar el calculo
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES -----------------------------------------
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs between the first c_PERC_PERCEPCIONES_ and c_PGR1_PERCEPCION_GRAVADA_, the
                ' same order as in the regular chain.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The Reglamento test below reads concept "30", which p_30_AGUINALDO_ and
                ' p_890Z_AJUSTE_ have already processed.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '''-------------------------

                'ISPT===========================================================================================
                'Calculo de ISPT-------------------------------------

                If mCONCEPTOS("30").Reglamento = 80 Then
                    ' Reglamento 80 uses the same three-way ISPTProyectaPeriodo choice as the
                    ' regular chain. There is no "99" table check here, and no Case Else.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        ' Setting 1 calls the plain d_51_ISPT_ routine.
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        ' Setting 2 calls the projecting variant.
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        ' Setting 3 calls the SUBSMen projecting variant.
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select

                ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                    ' Reglamento 86 uses this routine instead. Any other Reglamento value computes
                    ' no tax in this chain.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                'PENSION ALIMENTICIA ---------------------
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PRESTAMO CAJA DE AHORRO ----------------
                d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '09/10/2009 Para que se pueda modificar el aguinaldo despues de realizar el calculo
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES Y DEDUCCIONES ---------------------------
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deduction totals follow the second c_PERC_PERCEPCIONES_ call, so both reflect
                ' the d_590Z_AJUSTE_ step.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The cheque step runs after both totals, as in the regular chain.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Here c_DOS_POR_CIENTO_SN_ runs after the cheque step. In the regular chain it
                ' runs before the final totals.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Else
                ' Workers not flagged for calculation are marked the same way as in the regular
                ' chain.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' The error is shown in a modal box and processing for this worker stops.
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fondo de ahorro chain: two p_44 payment steps, then totals and the cheque. No tax step is
    ''' called here.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        ' An exception ends this worker's chain after the message box.
        Try

            ' There is no Else branch, so a worker with CalcularNomina false gets no call at all,
            ' not even c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then

                'Saldo Calculado del F.A. devuelto al trabajador 08/11/09 NOMINA SALDO 46 Y SALDO 47                
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Runs after p_44_DevolucionFondoAhorroTrabajador. Both steps receive the mSALDOS
                ' collection.
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                ' First totals pass. It is repeated below, around the deduction totals.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The exempt step runs between the two totals calls, as in the other chains.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' No branch reads this step's result within this method.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '''-------------------------

                'PERCEPCIONES Y DEDUCCIONES ---------------------------
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Only c_DEDU_DEDUCCIONES_ runs on the deduction side, since no d_ step is called
                ' in this chain.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The cheque step is the last call in this chain.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' Errors are reported with the class-qualified prefix and not rethrown.
            System.Windows.Forms.MessageBox.Show("CLS_CRYSTAL_SYTEFEN.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' PTU chain: day count, payment, totals, a fixed tax routine, pensión alimenticia, deduction
    ''' totals and cheque.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        ' Any failing step ends the chain for this worker.
        Try
            ' Workers with CalcularNomina false go to c_NO_CALCULADO_INCAPACITADO in the else
            ' branch.
            If mTRABAJADOR.CalcularNomina Then

                ' The day count is computed before p_31_PTU_PAGO_, which follows it.
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PTU PAGO
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'PERCEPCIONES -----------------------------------------
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Unlike the other chains, no c_PGR1_PERCEPCION_GRAVADA_ step follows, and
                ' c_PERC_PERCEPCIONES_ runs only once.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'ISPT ============================================================================================
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'PENSION ALIMENTICIA
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DEDUCCIONES ------------------------------------------
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The cheque step runs after c_DEDU_DEDUCCIONES_, so it follows both the tax step
                ' and d_55.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The two-percent step runs last here, as in the aguinaldo chain.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' The non-calculated marker is used only when CalcularNomina is false.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' A modal message box reports the error under the class-qualified PTU prefix.
            System.Windows.Forms.MessageBox.Show("CLS_CRYSTAL_SYTEFEN.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Special-period chain: otras percepciones, totals, an ISPT choice keyed on concept "29",
    ''' pensión alimenticia, deduction totals, cheque and the two-percent step.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        ' Exceptions are shown under the "ProcesarCalculoPeriodoEspecial" prefix and not rethrown.
        Try
            ' There is no Else branch, so a worker with CalcularNomina false is left without any
            ' concept calls.
            If mTRABAJADOR.CalcularNomina Then

                'OTRAS PERCEPCIONRES
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '''-------
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs after c_PERC_PERCEPCIONES_ and before c_PGR1_PERCEPCION_GRAVADA_, as in the
                ' other chains.
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The Reglamento test below reads concept "29", which p_29_OTRAS_PERCEPCIONES_
                ' processed first.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '''-------------------------

                If mCONCEPTOS("29").Reglamento = 80 Then

                    'ISPT===========================================================================================
                    'Calculo de ISPT-------------------------------------

                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Reglamento 80 with table "99" uses the ISPTProyectaPeriodo setting. A
                        ' value other than 1, 2 or 3 computes no ISPT.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            ' Setting 1 calls the plain d_51_ISPT_ routine.
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            ' Setting 2 calls the projecting variant.
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            ' Setting 3 calls the SUBSMen projecting variant.
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' Reglamento 80 with any table other than "99" uses d_51_ISPT_SegunTabla,
                        ' as in the regular chain.
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    ' Reglamento 86 uses this routine. Any other value leaves the chain with no
                    ' tax step.
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                'PENSION ALIMENTICIA ---------------------
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'DEDUCCIONES ------------------------------------------
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The cheque step runs after c_DEDU_DEDUCCIONES_. c_PERC_PERCEPCIONES_ is not
                ' repeated after the tax step.
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The two-percent step runs after the cheque step, as in the aguinaldo and PTU
                ' chains.
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            ' A modal message box reports the error, and the remaining steps are skipped.
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The Implements clause is commented out, so this method is not bound to I_FORMULARIO and is
    ''' reachable only by direct calls on the class. Its CalcularNomina branch contains no
    ''' statements.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        ' Only an exception from the CalcularNomina check can reach the handler below.
        Try

            ' Both outcomes of this check leave mCONCEPTOS untouched.
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' The prefix matches the method name.
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' As with ProcesarCalculoContingencia, the Implements clause is commented out, and the method
    ''' only evaluates CalcularNomina.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        ' The handler can catch only exceptions raised while reading CalcularNomina.
        Try

            ' Neither branch of this check has any statements.
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            ' The message box uses the method name as its prefix.
            System.Windows.Forms.MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
