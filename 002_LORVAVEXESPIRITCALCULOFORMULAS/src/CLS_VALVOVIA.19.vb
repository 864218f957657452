' Computes one worker's payroll for one period by calling the calculation routines of this partial
' class in a fixed order. All of them share the same worker, period and concept collection, so
' each routine runs after the values left in mCONCEPTOS by the routines before it. The trimmed
' period type picks the sequence: "NOMINA" runs day counts, earnings, totals, tax, deductions,
' provisions and net totals, and "REMANENTE" runs a shorter chain of the _R_ variants. A worker
' whose CalcularNomina flag is not True gets a single routine instead. The first character of
' gPARAMS02.Modo_Operacion adds or skips some steps.
Option Strict Off
Option Explicit On

Partial Public Class CLS_VALVOVIA
	Implements I_FORMULARIO
	
	''' <summary>
	''' Entry point required by I_FORMULARIO. The two period-type tests are separate Ifs, but one
	''' trimmed value cannot equal both "NOMINA" and "REMANENTE", so at most one sequence runs. Any
	''' other period type leaves this method doing nothing for a worker whose CalcularNomina is
	''' True. mSALDOS, mHORAsEXTRAS and mANUALES are passed only to the routines whose signatures
	''' take them.
	''' </summary>
	Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
		' An exception from any routine stops every call after it. Values already written by
		' earlier routines stay as they are. The error is shown and not rethrown, so the caller
		' sees a normal return.
		Try
		
'===================================================
'  Procesamiento de los calculos de SALDOS
'===================================================
		
		If mTRABAJADOR.CalcularNomina = True Then
			'UPGRADE_WARNING: La comparación de cadenas puede dar resultados diferentes a la original de Visual Basic. Haga clic para obtener más información.
			If mPERIODO.Tipo_Periodo.Trim = "NOMINA" Then
				' Inside the With block, the leading dot binds each call to this instance's
				' members.
				With Me
					' Day-count concepts come first. Every later routine receives this same
					' mCONCEPTOS, so moving a call changes which values already exist when the
					' routines after it run.
					Call .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS) '                            'AGREGADO
					Call .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					' Worked days and payroll days are computed after all absence, permit and
					' vacation counts.
					Call .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					'UPGRADE_WARNING: Mid tiene un nuevo comportamiento. Haga clic para obtener más información.
					If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
						' The first character of Modo_Operacion chooses the base pay routine: "A"
						' runs p_01_Sueldo and "C" runs p_01A_AsimiladoSalario. With any other
						' first character, no base pay routine runs in this branch.
						Call .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					End If
					
					'UPGRADE_WARNING: Mid tiene un nuevo comportamiento. Haga clic para obtener más información.
					If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
						Call .p_01A_AsimiladoSalario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					End If
					' The absence and permit earnings routines run after base pay, in the same
					' order as the day-count routines above.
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
					Call .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					' Of the extra collections, this routine takes only mHORAsEXTRAS, unlike
					' p_10A_HorasDobles below, which takes all of them.
					Call .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
					Call .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Call .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_27B_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Call .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
					Call .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					Call .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					' fnAplicaPercepciones is called without the leading dot but still resolves in
					' scope. It runs after every named earnings routine and before the totals,
					' with the same "N" argument that p_42_FondoAhorro gets.
					Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
					
					' First totals pass: total earnings, exempt amounts, deductible amount and
					' taxable earnings. These run only after all earnings routines, so the tax
					' step below finds them already in mCONCEPTOS.
					Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					' Balances and general deductions are applied after the taxable totals and
					' before the tax routine. The same call with the same arguments appears in the
					' REMANENTE branch.
					Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
					
					'UPGRADE_WARNING: La comparación de cadenas puede dar resultados diferentes a la original de Visual Basic. Haga clic para obtener más información.
					If mPERIODO.Tabla_Ispt.Trim = "99" Then
						' A tax table of "99" picks the routine from ISPTProyectaPeriodo: 1 is
						' plain, 2 projects, and 3 projects with the monthly subsidy. Any other
						' value matches no Case, so no tax routine runs in this pass.
						Select Case gPARAMS02.ISPTProyectaPeriodo
							Case 1
								Call .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
							Case 2
								Call .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
							Case 3
								Call .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
						End Select
					Else
						' With any other table code, tax is taken from the table-based routine,
						' and ISPTProyectaPeriodo is not read.
						Call .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					End If
					
					' These tax adjustments run after the base tax routine in a fixed order: the
					' regulation adjustment, then the credit adjustment with mSALDOS, then the
					' annual adjustment and the employment subsidy complement.
					Call .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					Call .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
					
					Call .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					
					'UPGRADE_WARNING: Mid tiene un nuevo comportamiento. Haga clic para obtener más información.
					If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
						' IMSS is deducted only when Modo_Operacion starts with "A". For example,
						' a mode beginning with "C" skips this call and also the provisions
						' further down.
						Call .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					End If
					
					' The fixed deductions run after tax and IMSS, each working on the same
					' concept collection.
					Call .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_53B_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_53C_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					Call .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
					Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

					Call .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

					Call .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Call .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					Call .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					Call .d_64_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
					Call .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					Call .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Call .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					'UPGRADE_WARNING: Mid tiene un nuevo comportamiento. Haga clic para obtener más información.
					If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
						' The provision routines (IMSS, INFONAVIT, year-end bonus, vacations, SAR,
						' vacation premium) run only in mode "A". They come after all deductions
						' and before the net totals.
						Call .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						Call .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						Call .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						Call .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						Call .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
						Call .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					End If
					
					' First net pass: total earnings, total deductions, then the net figure, with
					' the same "N" argument used elsewhere in this branch.
					Call .c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
					
					' Second pass. p_39_AYUDA_ALIMENTOS_ runs only after the first net figure
					' exists. Then social welfare, total earnings, exempt and taxable amounts are
					' recomputed, and tax is recomputed with the same selection rules as above.
					' This pass does not repeat c_EXEN_DEDUCIBLE_.
					Call .p_39_AYUDA_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					'UPGRADE_WARNING: La comparación de cadenas puede dar resultados diferentes a la original de Visual Basic. Haga clic para obtener más información.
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
					
					' Other deductions are added after the recomputed tax. The deduction total and
					' the net figure then alternate three and two times, ending on the deduction
					' total; each call starts from what the previous one left.
					Call .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
					Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")
					Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					' The support concepts (sports, study grants, breakfast, retirement) run after
					' the last totals call, so anything they write comes after those totals were
					' computed.
					Call .c_AEAD_APOYO_ACT_DEPORTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_AEBE_APOYO_BECAS_ESTUDIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_AEDE_APOYO_DESAYUNO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_AERE_APOYO_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					' Final step of the NOMINA sequence.
					Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				End With
			End If
			
			'UPGRADE_WARNING: La comparación de cadenas puede dar resultados diferentes a la original de Visual Basic. Haga clic para obtener más información.
			If mPERIODO.Tipo_Periodo.Trim = "REMANENTE" Then
				' REMANENTE sequence, built mostly from the _R_ variants. Compared with NOMINA,
				' base pay runs without a mode test and no tax or IMSS routine is called.
				' fnAplicaPercepciones and the provisions are also skipped, and totals are
				' computed once.
				With Me
					Call .c_DIASF_R_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS) '                            'AGREGADO
					Call .c_DPXP_R_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DINCAP_R_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASM_R_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIAST_R_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASO_R_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASP_R_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASR_R_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASS_R_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DAUS_R_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASC_R_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DDESC_R_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DIASX_R_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DVAC_R_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DVIG_R_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_DNOM_R_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					' This is the only day-count routine in either branch that also receives
					' mANUALES, mSALDOS and mHORAsEXTRAS.
					Call .c_DPE_DiasPermisoEspecial(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
'=========================
'  Percepciones
'=========================
					Call .p_01_R_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					'UPGRADE_WARNING: Mid tiene un nuevo comportamiento. Haga clic para obtener más información.
					If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
						' p_01_R_Sueldo above runs in every mode. Only the "C" mode adds the
						' assimilated-salary routine, so in mode "C" both routines run here.
						Call .p_01A_R_AsimiladoSalario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					End If
					Call .p_02A_R_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_02B_R_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_02C_R_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_02D_R_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_02E_R_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_02F_R_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_02G_R_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_02H_R_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_02I_R_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_02P_R_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_03_R_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_04_R_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					' Pending days, and later the fixed overtime routine
					' p_10C_R_HORAS_EXTRAS_FIJAS_, appear only in this branch.
					Call .p_05_R_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_06_R_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_07_R_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_08_R_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_10_R_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
					Call .p_10A_R_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .p_10C_R_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
					
					Call .p_12_R_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_13_R_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_14_R_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_15_R_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_16_R_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_16A_R_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_19_R_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_20_R_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_21_R_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Call .p_22_R_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_23_R_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_25_R_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					Call .p_27_R_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_30_R_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Call .p_31_R_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_32B_R_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .p_42_R_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
					Call .p_43_R_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					Call .p_45_R_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					' Total earnings are computed once, after every earnings routine and before
					' balances and deductions are applied.
					Call .c_PERC_R_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					' Same balance and deduction call as in the NOMINA branch. In this branch it
					' comes right after the earnings total and before every named deduction
					' routine.
					Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
					
'====================
'  Deducciones
'===================
					Call .d_53_R_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					' Of the union-fee routines here, only the extraordinary one takes all the
					' collections.
					Call .d_53A_R_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .d_53B_R_CUOTA_SINDICAL_B_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_53C_R_CUOTA_SINDICAL_C_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					Call .d_54_R_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
					Call .d_54D_R_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

					Call .d_56_R_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
					Call .d_56A_R_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

					Call .d_58_R_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					Call .d_60A_R_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_61_R_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_65_R_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_65A_R_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
					Call .d_65B_R_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_65C_R_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_65F_R_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_68_R_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_84_R_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_85_R_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_86_R_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .d_90_R_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
					' A single closing pass gives total deductions, then the net figure. Unlike
					' NOMINA, the net routine here takes no "N" argument.
					Call .c_DEDU_R_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					Call .c_CHEQ_R_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
					
				End With
			End If
		Else
			' A worker whose CalcularNomina is not True skips both sequences, whatever the period
			' type, and gets only this routine.
			Call c_NO_R_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
		End If
		
		Catch ex As Exception
			' The class name prefix shows where the error came from. MessageBox.Show blocks the
			' calling thread until the message is dismissed, and then the method returns normally.
			System.Windows.Forms.MessageBox.Show("CLS_VALVOVIA.ProcesarCalculo : " & ex.Message)
		End Try
	End Sub
End Class
