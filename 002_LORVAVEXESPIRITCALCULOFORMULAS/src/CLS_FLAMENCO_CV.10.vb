' Runs one worker's payroll through a fixed sequence of calculation routines for each type of run,
' and exposes them as the I_FORMULARIO entry points: ordinary payroll, aguinaldo, savings-fund
' payout, PTU and special period. Every routine gets the same worker, period and mCONCEPTOS
' collection, and some also get the balances, overtime or annual collections. Day counters run
' first, then perceptions (p_), totals, deductions (d_) and provisions, with totals computed again
' before the net routines. An exception in any step stops the rest of that worker's run and only
' shows a message box; it does not reach the caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.FORMULAS

Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO

#Region "|_CONTROLADORES_DE_PROCESO_|"
    '---------------------------> CONTROLADOR GENERAL DE CALCULO
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' The Try covers the whole sequence, so an error in one routine skips every later routine
        ' for this worker, including the totals and net routines.
        Try
            ' When CalcularNomina is False, none of the calculation routines run, and only
            ' c_NO_CALCULADO_INCAPACITADO is called for the worker.
            If mTRABAJADOR.CalcularNomina Then
                ' All six day-counting routines run before any perception routine.
                Call c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The "N" flag passed here is also passed to fnAplicaPercepciones,
                ' fnAplicaSaldoSyDeducciones and d_51_ISPT_ProyectaSUBSMen in this run.
                Call p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
                
                'PERMISO POR PATERNIDAD
                Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Call p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'BONOS POR RESULTADOS
                Call p_06_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Apart from p_02P and the two generic fnAplica helpers, this is the only
                ' ordinary-run routine that receives the overtime collection.
                Call p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                Call p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_13A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'NO UTILIZAR : USAR 17B 
                Call p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
               

                'PRIMA VACACIONAL
                Call p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' The captured vacation premium runs right after the calculated one in p_21, which
                ' also receives the annual concepts.
                Call p_21A_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_24_LIDER_DE_SERVICIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_24A_LIDER_DE_CALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The savings-fund and food-voucher perceptions receive mANUALES as well.
                Call p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                Call p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call p_45A_COMPLEMENTO_VALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' This is the last named perception routine before the generic perception helper.
                Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' fnAplicaPercepciones runs after every named perception routine and receives all
                ' six collections.
                Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                ' First totals pass: perceptions, then exempt, then taxable, all before any ISPT
                ' routine. c_PERC runs again at the end, after the deductions and provisions.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The generic deduction helper runs before the ISPT choice and is called with True
                ' and the "N" flag.
                Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ' Tabla_Ispt is trimmed, so a value such as " 99 " still selects the
                ' parameter-driven ISPT branch; any other value uses d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then

                    ' ISPTProyectaPeriodo picks one of three ISPT routines. A value other than 1,
                    ' 2 or 3 matches no Case, so no base ISPT routine runs and execution continues
                    ' at d_51x_REGLAMENTO_86_.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)                      '25/07/2013
                        Case 2
                            Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)    'NUEVOS CALCULOS 04/07/2019
                        Case 3
                            Call d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")    'NUEVOS CALCULOS 31/08/2023
                    End Select

                Else
                    ' Any table code other than "99" ignores ISPTProyectaPeriodo entirely.
                    Call d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' The two REGLAMENTO routines follow whichever base ISPT routine ran.
                Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The ISPT and credit adjustments come after the base and REGLAMENTO steps; d_51E
                ' also receives the balances collection.
                Call d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_51E_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                'CALCULO DE REGLAMENTO 86 PTU
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            
                ' IMSS is called after all the ISPT-related routines and before the voucher and
                ' fund deductions.
                Call d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_53A_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_54 is the only deduction in this group that receives both balances and annual
                ' concepts.
                Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'SEGURO DE VIVIENDA
                Call d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                Call d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call d_58B_CUOTA_SIND_EXT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The loan and savings-box deductions receive mSALDOS; only d_64 also receives the
                ' annual concepts.
                Call d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Call d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Call d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                Call d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                Call d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                'NUEVAS DEDUCCIONES
                Call d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The deductions from here to d_65H receive only the worker, period and concepts.
                Call d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_65D_CLASES_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_65G_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_65H_POBLADO_APOYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The tools and TURIBONOS receivable deductions receive the balances collection.
                Call d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Call d_65J_CxC_TURIBONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                'NUEVAS DEDUCCIONES 2024
                Call d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' d_67 receives mSALDOS and runs after most deductions, but before d_68 and d_69.
                Call d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Call d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The provisions are computed after all deductions and before the final totals
                ' pass.
                Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Second totals pass: perceptions are recalculated and deductions are totalled
                ' once every deduction routine has run.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The net routines run only after both totals are available.
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                Call c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' c_DOS_POR_CIENTO_SN_ is the last step of the ordinary run.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' For a worker not flagged for calculation, only this routine runs.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The message is prefixed with the class and method, so the user can tell which run
            ' failed; processing does not continue past the failed step.
            MessageBox.Show("CLS_FLAMENCO_CV.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub
    '---------------------------FIN DE PROCESO CONTROLADOR------------------------------

    '---------------------------> CONTROLADOR PARA AGUINALDO
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' As in the ordinary run, an exception here ends this worker's aguinaldo run with only a
        ' message box.
        Try
            ' A worker with CalcularNomina False falls to c_NO_CALCULADO_INCAPACITADO, as in the
            ' ordinary run.
            If mTRABAJADOR.CalcularNomina Then

                ' Aguinaldo days are counted first, before the aguinaldo perception.
                Call c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The aguinaldo and PTU runs use p_03_BONIFICACION_ANUAL_, while the ordinary and
                ' special runs use p_04A_BINIFICACION_ANUAL_.
                Call p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_30 receives the annual concepts along with the period's concepts.
                Call p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_890Z_AJUSTE_ and d_590Z_AJUSTE_ are called only in the aguinaldo run.
                Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Perceptions, exempt and taxable totals are computed before d_51x_REGLAMENTO_86_;
                ' this run calls no other ISPT routine.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Only alimony, salary advance and the 590Z adjustment are deducted in this run.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Perceptions are totalled again after the deductions, then deductions are
                ' totalled, as at the end of the ordinary run.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This run ends with c_DOS_POR_CIENTO_SN_, as the ordinary run does.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The failure message names the class and the aguinaldo method.
            MessageBox.Show("CLS_FLAMENCO_CV.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    '---------------------------> CONTROLADOR PARA FONDO DE AHORRO
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            ' There is no Else here, so a worker with CalcularNomina False gets no routine at all,
            ' not even c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then
                ' Each of the three savings-fund routines receives all six collections: interest
                ' first, then the worker's and the company's refunds.
                Call p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' c_PERC_PERCEPCIONES_ runs here and again at the next totals step, with only
                ' exempt and taxable totals in between and no deduction routine in this run.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This run ends at the net routine; it calls neither c_CHEQ1_MONEDA_EXTRANJERA_
                ' nor c_DOS_POR_CIENTO_SN_.
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' Unlike the other handlers, this message has no class-name prefix.
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub


    '---------------------------> CONTROLADOR PARA PTU
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            ' A worker with CalcularNomina False gets c_NO_CALCULADO_INCAPACITADO, as in the
            ' ordinary and aguinaldo runs.
            If mTRABAJADOR.CalcularNomina Then
                ' PTU days are counted before the PTU perceptions.
                Call c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PTU payment, guarantee and compensation run in that order, all after the annual
                ' bonus.
                Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_31B_GARANTIA_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'COMPENSACION PTU
                Call p_31C_COMPENSACION_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' In this run the taxable total runs before the perceptions and exempt totals,
                ' which is the reverse of the ordinary and aguinaldo runs.
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'REGLA 86 PTU
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The PTU run deducts only alimony and salary advance after the PTU REGLAMENTO 86
                ' step.
                Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Unlike the ordinary and aguinaldo runs, perceptions are not totalled again after
                ' the deductions.
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This run ends with c_DOS_POR_CIENTO_SN_, as the ordinary and aguinaldo runs do.
                Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' For a worker not flagged for calculation, only this routine runs.
                Call c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            ' The message names only the method, not the class.
            MessageBox.Show("ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    '---------------------------> CONTROLADOR PARA PERIODO ESPECIAL

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            ' There is no Else here, so a worker with CalcularNomina False gets no routine in the
            ' special-period run.
            If mTRABAJADOR.CalcularNomina Then
                ' Concept 28I and the annual bonus are the only perceptions in this run.
                Call p_28I_Concepto28I_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULO DE REGLAMENTO 86 PTU
                Call d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'CALCULO DE ISPT
                Call d_51_ISPT_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                'TOTALES
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here the PTU REGLAMENTO 86 step and d_51_ISPT_ESPECIAL_ run before any totals
                ' routine, whereas the ordinary run totals perceptions before its ISPT step.
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deductions are totalled directly after the taxable total, with no separate
                ' deduction routine in this run.
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' This run ends at the net routine, with no c_DOS_POR_CIENTO_SN_ step.
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            ' The failure message names only the method.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

    '---------------------------> CONTROLADOR PARA PERIODO CONTINGENCIA

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        ' This method has no Implements clause, so it is reached only by calls on this class
        ' itself, not through I_FORMULARIO.
        Try
            ' The If body is empty: the method reads CalcularNomina and then returns without
            ' calling any routine.
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Like ProcesarCalculoContingencia, this method has no Implements clause and is reached only
    ''' through this class.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            ' The If body is empty, so only CalcularNomina is read and no routine runs.
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            ' The message box can only show an error raised while reading CalcularNomina.
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
