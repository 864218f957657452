' Runs the payroll formulas for one worker and period by calling concept routines in a fixed
' order, each reading and updating the shared concept collection mCONCEPTOS, looked up by concept
' code such as "PERC" or "DNOM". Day-count concepts come first, then perceptions, then the
' perception totals, then taxes and deductions, then provisions and the final report totals, so
' later routines can read what earlier ones stored. The global gPARAMS02 chooses the operating
' mode and the ISR variant. A second entry point runs a shorter sequence for the aguinaldo
' calculation over the same collections.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

	''' <summary>
	''' Entry point for a regular payroll run. Every routine here is a Sub with no return value, so
	''' results pass between steps only through the collections. Moving a call earlier than a
	''' concept it reads would change the result. An exception in any step skips all remaining steps
	''' for this worker and is only shown in a message box. The Sub then returns normally, so the
	''' caller goes on to the next worker.
	''' </summary>
	Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
		'*******************************************************************************************************************************
		'//**Este procedimiento es el encargado de hacer el calculo de TODAS las formulas para cada TRABAJADOR y CONCEPTO en el PERIODO
		'******************************************************************************************************************************

		Try


			' A worker with CalcularNomina False gets none of the formulas, only the
			' c_NO_CALCULADO_INCAPACITADO routine at the Else.
			If mTRABAJADOR.CalcularNomina Then
				'CALCULO DE CONCEPTOS CONTROL 1
				c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				' The day counters run before any p_ routine because the money concepts below are
				' called after them and can read the day totals they store.
				c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				' Trim lets padded values match, so Categoria "SEMANAL  " with TipoNomina 3
				' computes the seventh-day count. TipoNomina 6 skips it, and so does any category
				' other than weekly. The same test guards p_02_SeptimoDia further down.
				If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
					c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				End If
				' Only the first character of Modo_Operacion is tested. "A" runs the full salaried
				' sequence and "C" runs the honorarios block below. These are two separate Ifs, so
				' a value starting with any other letter computes neither block. It still reaches
				' the report totals at the end.
				If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then

					'CALCULO DE CONCEPTOS

					p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
					p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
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
					p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
					p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					' This step and p_10C take the overtime collection but not the annual or
					' balance collections.
					p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
					p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

					p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
					p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					' This is the reverse of the seventh-day test. Weekly periods of TipoNomina 6
					' pay proportional vacations and aguinaldo inside this payroll run. Other
					' periods get neither call.
					If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" Then
						p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					End If
					p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

					' The premium routines get all six collections, unlike most of the calls
					' above, so they can also read balances, annual totals and overtime.
					p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
					p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

					p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

					' Runs after every p_ routine and before the totals, so whatever it applies is
					' counted in PERC, EXEN and PGR1.
					fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

					' These totals are called in this order, and the tax and deduction steps below
					' come after them.
					c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

					' Unlike d_53D below, this vales deduction sits outside the gate, so it runs
					' even when the gate skips every other deduction.
					d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

					' Taxes and deductions run only when PERC is nonzero and at least one of DNOM,
					' DVIG, DPEND or DVAC is nonzero. For example, PERC 0 skips them all, and so
					' does PERC 1500 with all four day concepts at 0. VB And and Or do not
					' short-circuit, so all five lookups are always evaluated.
					If mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 Or mCONCEPTOS("DPEND").Total <> 0 Or (mCONCEPTOS("DVAC").Total <> 0)) Then

						' Called before any ISR routine, with True and "N" as its flag arguments.
						fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
						' Tabla_Ispt "99" lets ISPTProyectaPeriodo choose the ISR routine. Any
						' other table value uses the table-driven routine at the Else.
						If mPERIODO.Tabla_Ispt.Trim = "99" Then
							' The Select has no Case Else. A value other than 1, 2 or 3 computes
							' no base ISR, but the adjustments that follow still run.
							Select Case gPARAMS02.ISPTProyectaPeriodo
								Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
								Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
								Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
							End Select
						Else
							d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						End If

						' The ISR adjustments and subsidy complements follow the base ISR, so they
						' run after whichever base routine was chosen above.
						d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
						d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
						d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
						d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
						d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
						d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
						d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
						d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

						' The IMSS deductions run after all ISR steps. The deductions from d_53A
						' onward then follow in the order written.
						d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

						d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

						d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
						d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
						d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
						d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						' The Infonavit credit is calculated before its refund and complement
						' concepts.
						d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

						d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

						d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
						d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
						d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
						d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
						d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
						d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

					End If

					' The provisions are inside mode "A" but outside the deduction gate, so they
					' are calculated even when no deductions were applied.
					c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				End If

				' The honorarios mode only computes honorarios, then their IVA caused and
				' retained, then their ISR, in that order. No days, salaried concepts or
				' provisions are calculated.
				If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
					p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				End If

				'DESPLIEGUE DE REPORTE DE NOMINA
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				' PERC has just been totalled again, on the line before, so that the report totals
				' include everything added after the first total. DEDU is then totalled from the
				' deductions computed above.
				c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				' The regular run uses c_CHEQ_NOMINA_ELECTRONICA2_. The aguinaldo run uses
				' c_CHEQ_NOMINA_ELECTRONICA_.
				c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			Else
				' This is the only routine run when CalcularNomina is False.
				c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If

		Catch ex As Exception
			' The message is the only trace of the failure. Concepts already written before the
			' exception stay in the collections.
			MessageBox.Show("CLS_CRYSTAL_SELMERO.ProcesarCalculo : " & ex.Message)
		End Try

	End Sub

	''' <summary>
	''' Entry point for the aguinaldo run. It uses the same six collections but a much shorter,
	''' fixed sequence: days, aguinaldo, totals, ISR by regulation, a few deductions, then report
	''' totals.
	''' </summary>
	Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo

		Try
			' This is the same worker filter as in the payroll run, with the same fallback
			' routine.
			If mTRABAJADOR.CalcularNomina Then

				' The aguinaldo days are computed before p_30_AGUINALDO_. The 890Z adjustment then
				' runs after the aguinaldo amount.
				c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
				p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				' The totals must follow the perception routines so that EXEN and PGR1 reflect the
				' aguinaldo and its adjustment before ISR is computed.
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				' The ISR method is chosen by the Reglamento of concept "30". A value of 80 uses
				' the same ISPTProyectaPeriodo switch as the payroll run, and 86 uses
				' d_51x_REGLAMENTO_86_. Any other value computes no ISR at all.
				If mCONCEPTOS("30").Reglamento = 80 Then
					Select Case gPARAMS02.ISPTProyectaPeriodo
						Case 1 : d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
						Case 2 : d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
						Case 3 : d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
					End Select
				ElseIf (mCONCEPTOS("30").Reglamento = 86) Then
					d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				End If

				' Only these three deductions and the 590Z adjustment apply in this run, and
				' unlike the payroll run there is no PERC or days gate.
				d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_63_PRES_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				' The deduction adjustment comes last, after the other deductions and before DEDU
				' is totalled.
				d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


				' PERC is totalled a second time here so the report totals reflect the whole
				' sequence before DEDU and the cheque routine run.
				c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				' In this run the two percent concept is computed after the cheque routine. The
				' payroll run computes it before the report totals.
				c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			Else
				c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If


		Catch ex As Exception
			' As in the payroll run, the exception ends this worker's aguinaldo sequence and is
			' shown without being rethrown.
			MessageBox.Show("ProcesarCalculoAguinaldo : " & ex.Message)
		End Try

	End Sub

End Class
End Namespace
