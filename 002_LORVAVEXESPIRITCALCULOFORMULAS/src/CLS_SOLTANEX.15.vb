' Computes one worker's payroll, or year-end bonus, for one period by calling a fixed sequence of
' concept routines that all receive the same worker, period and collection objects. Day-count
' routines run first, then percepciones, then totals and ISPT, then deductions, then provisions,
' and finally a recomputation of totals and the net payment. The deduction block is gated by the
' Total of the "PERC" entry in mCONCEPTOS, read after c_PERC_PERCEPCIONES_ has run, so moving a
' call can change what later routines find in the shared collections. fnUltimoAniversario
' separately derives the most recent anniversary of a join date relative to the current clock.
Imports System.Windows.Forms
Imports System.Math
Imports MinetraLogic.CSL_Objects
Imports MinetraLogic.CSL_Functions
Imports MinetraLogic.ValidateKey
Imports System.Security.Cryptography
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_SOLTANEX
	Implements I_FORMULARIO

	''' <summary>
	''' Returns the latest anniversary of FechaIngreso that is strictly before now: this year's date
	''' if it has already passed, otherwise last year's. Only the day and month of FechaIngreso are
	''' used, and the year always comes from DateTime.Now. For example, with a join date of
	''' 15/03/2010 and today 01/06/2024, 15/3/2024 is returned; with today 01/02/2024, 15/3/2024
	''' lies ahead, so 15/3/2023 is returned.
	''' </summary>
	Function fnUltimoAniversario(FechaIngreso As DateTime) As DateTime
		' auxF holds the date as a d/M/yyyy string so that both branches can rebuild it before
		' parsing with the same exact pattern.
		Dim dd1 As DateTime, difDias As Integer, auxF As String
		Dim mes = FechaIngreso.Month
		Dim dia = FechaIngreso.Day
		' A 29 February join date becomes 28 February in a non-leap year, because "29/2/yyyy"
		' would not parse and DateTime.ParseExact would throw.
		If mes = 2 And dia = 29 AndAlso Not Date.IsLeapYear(DateTime.Now.Year) Then
			auxF = (dia - 1) & "/" & mes & "/" & DateTime.Now.Year.ToString()
		Else
			auxF = dia & "/" & mes & "/" & DateTime.Now.Year.ToString()
		End If
		' The string is built as day/month/year and parsed with that exact pattern, so it is read
		' the same whatever the machine culture is.
		dd1 = DateTime.ParseExact(auxF, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
		' dd1 is midnight of the anniversary, so on the anniversary day itself less than a whole
		' day has passed and difDias is 0; that case falls through to the previous year, as do
		' anniversaries still to come this year.
		difDias = DateDiff(DateInterval.Day, dd1, DateTime.Now)
		If difDias > 0 Then
			Return dd1
		Else
			' The leap-year test is repeated for the previous year because a 29 February join date
			' may be valid this year but not last year. For example, in 2024 (a leap year) it goes
			' back to 28/2/2023.
			If mes = 2 And dia = 29 AndAlso Not Date.IsLeapYear(DateTime.Now.Year - 1) Then
				' Arithmetic binds tighter than the & operator, so Year - 1 is computed before
				' concatenation and the string ends in the previous year's number.
				auxF = (dia - 1) & "/" & mes & "/" & DateTime.Now.Year - 1
			Else
				auxF = dia & "/" & mes & "/" & DateTime.Now.Year - 1
			End If
			Return DateTime.ParseExact(auxF, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
		End If
	End Function

	''' <summary>
	''' Every routine below works on the same collection objects, so the call order is part of the
	''' calculation. A routine that reads an entry only sees what earlier calls have already stored.
	''' </summary>
	Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
		' Any exception stops all the remaining steps and is only shown in a message box. It is
		' not rethrown, so the caller continues, and entries written before the failure stay in
		' the collections.
		Try


		' When the worker is flagged not to be calculated, none of the routines in this branch
		' run. Only c_NO_CALCULADO_INCAPACITADO is called.
		If mTRABAJADOR.CalcularNomina = True Then

			' All the c_ day-count routines run before any p_ routine, so whatever they store in
			' mCONCEPTOS is in place before the percepciones start.
			c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DIASU_DiasPermisoSinGoceApoyo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				c_DIASZ_DiasPermisoConGoceContingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

			' The comparison is exact and case-sensitive after trimming, so only a category of
			' exactly "SEMANAL" gets c_SEPD_SeptimoDia.
			If mPERIODO.Categoria.Trim = "SEMANAL" Then
				c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If
			'__________________________________________________________________________________________
			' PERCEPCIONES  (PREFIJO P)
			'_____________________________________________________________________________________________
			p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
			' Item("02") is read directly, and p_02_SeptimoDia is the only percepcion here guarded
			' by IsVigente. The other percepciones in this list are called without a check at this
			' level.
			If mCONCEPTOS.Item("02").IsVigente = True Then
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
			p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				p_02U_PermisoSinGoceApoyo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_02Z_PermisoConGoceContingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			p_07B_PremioEficienciaSumSet(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			' Unlike its neighbours, this routine receives mHORAsEXTRAS in place of mANUALES and
			' mSALDOS.
			p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
			p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_10B_HorasDoblesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_11A_HorasTriplesCapturadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			'17 va aparte
			P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_20B_GRATIF_X_VACACIONES(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
		

				p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
				p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")


				p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				p_46A_INCAPACIDAD_AL_40(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_46B_INCAPACIDAD_AL_60(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_46C_INC_R_TRABAJO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_46D_INC_MATERNIDAD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_46E_INC_IMSS_60_N(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				p_49Y_LIQ_CAJA_AHORRO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				p_49Z_LIQ_INTERESES_CAJA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			p_50B_AJUSTE_ISPT_INVERTIDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			' Although named with the deduction prefix, this call sits before the deduction block
			' and outside the PERC > 0 check, so it runs even when total percepciones are zero.
			d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			'__________________________________________________________________________________________
			' D_E_D_U_C_C_I_O_N_E_S (PREFIJO D)
			'_____________________________________________________________________________________________
			c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			'descontar lo que exista en los saldos de mantenimiento Otras percepciones
			fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

			' First computation of PERC, EXEN and PGR1, made before ISPT and before the PERC > 0
			' check below. c_PERC_PERCEPCIONES_ is called again during finalization.
			c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			' A trimmed table code of "99" selects one of five formula routines through
			' gPARAMS02.ISPTProyectaPeriodo; any other code uses d_51_ISPT_SegunTabla. If
			' ISPTProyectaPeriodo is outside 1 to 5, no ISPT routine runs in this branch.
			If mPERIODO.Tabla_Ispt.Trim() = "99" Then 'USAR LAS FORMULAS PARA CALCULO SIN TABLAS
				Select Case gPARAMS02.ISPTProyectaPeriodo
					Case 1
						d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Case 2
						d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Case 3
						d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
					Case 4
						d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Case 5
						d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
				End Select
			Else
				d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If
			' Runs after either ISPT path, whatever the table code or ISPTProyectaPeriodo.
			d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				' These three ISPT adjustments are outside the PERC > 0 check, so they run even
				' when total percepciones are zero.
				d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
				d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			' A PERC total of zero or less skips fnAplicaSaldoSyDeducciones and every deduction
			' from d_52_Imss to d_86. The provisions and finalization below still run in that
			' case.
			If mCONCEPTOS.Item("PERC").Total > 0 Then

				' Called first in the block, ahead of all the deductions, and it is the only call
				' here that passes True.
				fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

				'__________________________________________________________________________________________
				' D_E_D_U_C_C_I_O_N_E_S (PREFIJO D)
				'_____________________________________________________________________________________________

				d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)


				d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
				d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


				d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
				d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

				d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

				d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
				d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_58C_CUOTA_POR_PORCENTAJE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
				d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_60_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
				d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
				d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			End If

			'__________________________________________________________________________________________
			' P_R_O_V_I_S_I_O_N_E_S (PREFIJO P)
			'_____________________________________________________________________________________________
			c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


			'__________________________________________________________________________________________
			' F_I_N_A_L_I_Z_A_C_I_O_N
			'_____________________________________________________________________________________________
			c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
		Else
			' Reached only when CalcularNomina is not True.
			c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
		End If

		Catch ex As Exception
			' The message prefix reads ProcesarCalculo, not the full method name.
			MessageBox.Show("CLS_SOLTANEX.ProcesarCalculo : " & ex.Message())
		End Try
	End Sub

	''' <summary>
	''' A shorter sequence for the year-end bonus: bonus days, concept 30, an adjustment, totals,
	''' ISPT chosen by concept 30's Reglamento, four deductions, and final totals. Unlike
	''' ProcesarCalculoNomina, it has no PERC &gt; 0 check and ignores Tabla_Ispt.
	''' </summary>
	Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
		Try


			If mTRABAJADOR.CalcularNomina = True Then

			c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

			' p_890Z_AJUSTE_ runs before the first totals, and its deduction counterpart
			' d_590Z_AJUSTE_ runs last among the deductions, before the final totals.
			p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


			c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' Reglamento 80 uses the same ISPTProyectaPeriodo selection as the payroll path, with
			' no table-based option. Reglamento 86 uses only d_51x_REGLAMENTO_86_. Any other value
			' leaves the bonus without an ISPT routine, and here d_51x runs only for 86, whereas
			' the payroll path always runs it.
			If mCONCEPTOS.Item("30").Reglamento = 80 Then
				Select Case gPARAMS02.ISPTProyectaPeriodo
					Case 1
						d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Case 2
						d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Case 3
						d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
					Case 4
						d_51_ISPT_ProyectaDiasFijos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
					Case 5
						d_51_ISPT_ProporcionInversa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
				End Select
			ElseIf mCONCEPTOS.Item("30").Reglamento = 86 Then

				d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If


			' These deductions run even when the PERC total is zero, because this path has no PERC
			' check.
			d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_63A_PRESTAMO_PERSONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
				d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			' PERC is recomputed after the deductions so that DEDU and the net payment are
			' computed from the final state.
			c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			Else
				c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If
		Catch ex As Exception
			' As in ProcesarCalculoNomina, the exception is only shown and not rethrown, so
			' partial results remain in the collections.
			MessageBox.Show("CLS_SOLTANEX.ProcesarCalculoAguinaldo : " & ex.Message())
		End Try
	End Sub


 
End Class
