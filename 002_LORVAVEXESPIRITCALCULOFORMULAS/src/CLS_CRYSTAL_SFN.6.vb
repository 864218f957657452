' Computes payroll perception concepts, one function per concept code. Each function works on the
' CLS_CONCEPTO entries in the shared mCONCEPTOS collection. When Capturado is set it takes the
' captured amounts Cap1 to Cap3; otherwise it derives a value from the worker, the period, annual
' accumulations, saved balances or the global parameters in gPARAMS02. It then sets Total, Exento
' and Gravado. Several functions add their Total into the running PGR1 concept, and the savings
' fund function adds its taxable part to PSGR, so each should run once per worker and calculation.
' p_44Z_LIQFAEMPTRAB_ sums and then clears the totals left by p_44 and p_44A, so it must come
' after them; any exception is only shown in a message box, and entries already written stay as
' they are.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CLASES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Linq
Imports System

Partial Public Class CLS_CRYSTAL_SFN
	Implements I_FORMULARIO

#Region "Formulas de Percepciones"

#Region "PERCEPCIONES PARA SFN"
	''' <summary>
	''' Sets 41A from the captured amount, taking Cap2 when it is non-zero and Cap1 otherwise. For
	''' company 012 on the month-end period it then adds a fixed bonus chosen by characters 5 to 7
	''' of the trimmed position key, on top of any captured amount. The three code groups do not
	''' overlap, so at most one bonus applies. If 41A is not captured and no bonus applies, Total
	''' keeps the value it already had.
	''' </summary>
	Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
											ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
											ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		'********************************************************************************
		' HABILITADO: 2010-01-26
		'********************************************************************************
		'
		' Solo se cobrara la ultima quincena de cada mes
		' El factor sera 100 pesos
		' Aplica a los puestos
		'SUPERVISOROS DE TURNO
		'JEFE DE SEGURIDAD
		'SUBGERENTE ADMINISTRATIVO
		'SEGURIDAD INDUSTRIAL
		'CHOFER DE EMBARCACION
		'BUCEADOR
		'ASISTENTE LIMPIEZA
		'INTENDENTE
		'MARINERO
		'CAMISA NEGRA
		'MONTACARGUISTA
		'SE DAN 150 PARA EL PUESTO DE OPERADORES DE EQUIPO
		'Y 80 PARA EL RESTO DE LOS PUESTOS
		'JEFE DE PERSONAL
		'RECEPCIONISTA

		Try
			With mCONCEPTOS
				If mCONCEPTOS("41A").Capturado Then
					If mCONCEPTOS("41A").Cap2 <> 0 Then
						.Item("41A").Total = mCONCEPTOS("41A").Cap2
					Else
						.Item("41A").Total = mCONCEPTOS("41A").Cap1
					End If
				End If

				' Example: position key ABCD610 gives Mid(...,5,3) = 610, so 150 is added. A key
				' shorter than five characters gives an empty string and matches no group.
				If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
					If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
						.Item("41A").Total += 100
					End If
					If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
						.Item("41A").Total += 150
					End If
					If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or _
						Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or _
						Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
						.Item("41A").Total += 80
					End If
				End If

				' 53E copies 41A only after the bonus is added; any later change to 41A is not
				' carried into 53E.
				.Item("53E").Total = .Item("41A").Total


				' CALCULO DEL NUEVO PGR 1
				'-----------------------------------------------------------------------------------------
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
				'-----------------------------------------------------------------------------------------

				.Item("41A").Exento = 0
				' With Exento forced to 0 the whole amount is taxable; the other premium functions
				' below follow the same pattern.
				.Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
			End With
		Catch Exc As Exception
			' The exception is only reported; concepts already changed above keep their new values
			' and the calling calculation goes on.
			MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & Exc.Message)
		End Try
	End Function

	''' <summary>
	''' Uses Cap1 when captured. Otherwise, only for company 005 and branch 005, it copies Cap1 of
	''' concept 40B, its captured value rather than its Total. In every other case 41B keeps its
	''' previous Total, and that value is still added to PGR1.
	''' </summary>
	Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
											ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
											ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		'********************************************************************************
		' HABILITADO: 2010-01-26
		'********************************************************************************

		Try
			With mCONCEPTOS
				If .Item("41B").Capturado Then
					.Item("41B").Total = .Item("41B").Cap1
				Else
					If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
						.Item("41B").Total = .Item("40B").Cap1
					End If
				End If

				' CALCULO DEL NUEVO PGR 1
				'-----------------------------------------------------------------------------------------
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("41B").Total
				'-----------------------------------------------------------------------------------------

				.Item("41B").Exento = 0
				.Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
			End With
		Catch Exc As Exception
			MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & Exc.Message)
		End Try
	End Function

	Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
											ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
											ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		'********************************************************************************
		' HABILITADO: 2010-01-26
		'********************************************************************************
		'
		' APLICA PARA PUESTOS
		'CHOFER DE CAMPAMENTO
		'PATRON DE LANCHA

		Dim mFALTAS As Double

		Try
			With mCONCEPTOS
				If .Item("41C").Capturado Then
					' Cap1 is taken as a number of days at the daily wage: Cap1 = 2 with
					' SueldoDiario = 300 gives 600. The same amount is copied into 40B as fully
					' taxable.
					.Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
					.Item("40B").Total = .Item("41C").Total
					.Item("40B").Exento = 0
					.Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
				Else
					' The automatic premium applies only to company 002 with CategoriaFactor S,
					' worker type SNA or SPA, and department 304 or 1022. Other workers leave 41C
					' and 40B unchanged here.
					If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
						.Item("41C").Total = mTRABAJADOR.SueldoDiario
						' Absences are DAUS minus DIASO. Any non-zero difference, positive or
						' negative, or any DIASR value cancels the one-day premium: DAUS 1 and
						' DIASO 0 give 1, so Total becomes 0.
						mFALTAS = .Item("DAUS").Total - .Item("DIASO").Total
						If mFALTAS <> 0 Or .Item("DIASR").Total <> 0 Then
							.Item("41C").Total = 0
						End If
						.Item("40B").Total = .Item("41C").Total
						.Item("40B").Exento = 0
						.Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
					End If
				End If

				' CALCULO DEL NUEVO PGR 1
				'-----------------------------------------------------------------------------------------
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
				'-----------------------------------------------------------------------------------------

				.Item("41C").Exento = 0
				.Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
			End With
		Catch Exc As Exception
			MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & Exc.Message)
		End Try
	End Function


#End Region

	''' <summary>
	''' Takes Cap1 only when captured and has no computed fallback, so a non-captured 41D keeps its
	''' prior Total, which is still added to PGR1.
	''' </summary>
	Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
											ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
											ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'********************************************************************************
		' HABILITADO: 2010-01-13
		'********************************************************************************
		Try
			With mCONCEPTOS
				If .Item("41D").Capturado Then
					.Item("41D").Total = .Item("41D").Cap1
				End If

				' CALCULO DEL NUEVO PGR 1
				'-----------------------------------------------------------------------------------------
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("41D").Total
				'-----------------------------------------------------------------------------------------

				.Item("41D").Exento = 0
				.Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
			End With
		Catch Exc As Exception
			MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & Exc.Message)
		End Try
	End Function


	''' <summary>
	''' Follows the same captured-only rule as 41D: Cap1 when captured, otherwise the existing
	''' Total, fully taxable and added to PGR1.
	''' </summary>
	Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
											ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
											ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		'********************************************************************************
		' HABILITADO: 2010-01-26
		'********************************************************************************

		Try
			With mCONCEPTOS
				If .Item("41E").Capturado Then
					.Item("41E").Total = .Item("41E").Cap1
				End If

				' CALCULO DEL NUEVO PGR 1
				'-----------------------------------------------------------------------------------------
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("41E").Total
				'-----------------------------------------------------------------------------------------

				.Item("41E").Exento = 0
				.Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
			End With
		Catch Exc As Exception
			MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & Exc.Message)
		End Try

	End Function


	''' <summary>
	''' Computes the savings fund contribution, concept 42, and splits it into exempt and taxable
	''' parts using two ceilings. The taxable ceiling is prorated by days, and the exempt ceiling is
	''' reduced by what EX42 has already accumulated in the month. MOD_CALCULO = F drops vacation
	''' days from the day counts and clears the concept unless it is flagged IsFiniquito. The result
	''' feeds EX42 and PSGR, and can reduce concept 13 for some workers of company 001.
	''' </summary>
	Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
								ByVal mPERIODO As CLS_PERIODO, _
								ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
								ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
								ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
								ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
								ByVal MOD_CALCULO As String)
		'********************************************************************************
		' HABILITADO: 2010-01-25
		'********************************************************************************

		Dim mUMA_DIARIO As Double
		Dim mREF As Double
		Dim mMAX_EXENTO As Double
		Dim mMAX_GRAVADO As Double
		Dim mDIAS As Integer
		Dim mDIAS_PAGADOS As Double
		Dim mBASE As Double
		Dim mFALTAS As Double = 0
		Dim mPORCENTAJE As Double
		Dim mDIAS_DESCUENTO As Double
		Dim mDIAS_PERCEPCION As Double = 0

		Try
			With mPERIODO
				' AplicaUma = SI picks the UMA daily value for the taxable ceiling and anything
				' else picks the minimum wage. Exento_UMA makes the same choice independently for
				' the exempt ceiling.
				mUMA_DIARIO = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				mREF = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				mDIAS_DESCUENTO = mCONCEPTOS.Item("DVAC").Total
				If MOD_CALCULO = "F" Then
					mDIAS_DESCUENTO = 0
				End If
				' The monthly ceiling is daily reference × 30 × 10 × 0.13, then prorated per day
				' over DNOM, vacation, SEPD, DPEND and DIASO days. A reference of 100 gives 3900 a
				' month; with 15 days in all, 3900 / 30 × 15 = 1950.
				mMAX_GRAVADO = mUMA_DIARIO * 30 * 10 * 0.13
				mMAX_GRAVADO = mMAX_GRAVADO / 30 * (mCONCEPTOS("DNOM").Total + mDIAS_DESCUENTO + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total)
				mMAX_EXENTO = (mREF) * 30 * 10 * 0.13
				' The exempt ceiling is the full monthly amount minus the EX42 already accumulated
				' this month, floored at 0: 3900 − 2500 leaves 1400, while 3900 − 4200 leaves 0.
				mMAX_EXENTO -= mANUALES("EX42").AcumuladoMensual
				mMAX_EXENTO = IIf(mMAX_EXENTO <= 0, 0, mMAX_EXENTO)

				mDIAS = .Dias

				With mCONCEPTOS
					' A captured amount is used as is: Cap1 becomes both Total and Exento in full,
					' and the ceilings below are not applied. Cap1 = 0 means a zero contribution.
					If .Item("42").Capturado Then
						If .Item("42").Cap1 <> 0 Then
							.Item("42").Total = .Item("42").Cap1
							mBASE = .Item("42").Total
						Else
							mBASE = 0
							.Item("42").Total = mBASE
						End If

						' In finiquito mode a concept not marked IsFiniquito is cleared, captures
						' included, and Capturado is reset, so the Exento set next is also 0.
						If MOD_CALCULO = "F" And Not .Item("42").IsFiniquito Then
							mBASE = 0
							.Item("42").Cap1 = mBASE
							.Item("42").Cap2 = mBASE
							.Item("42").Cap3 = mBASE
							.Item("42").Total = mBASE
							.Item("42").Capturado = False
						End If
						.Item("42").Exento = mBASE
					Else
						' The department and position exclusion lists are matched as ,key, so each
						' parameter string needs commas around every entry, including the first
						' and the last. An excluded worker leaves here, before EX42, PSGR and
						' concept 13 are touched, so those keep their previous values.
						If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
							Exit Function
						End If
						If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
							Exit Function
						End If
						'------------------------------------------------------------------------------------------------
						' CARGAMOS FACTOR DE DIAS PAGADOS ACTUALES
						' DIAS PAGADOS
						' DISCRIMINAMOS LOS DIAS DE INCUMPLIMIENTO Y DIAS SEPD
						'-----------------------------------------------------------------------------------------------
						mDIAS_PAGADOS = mCONCEPTOS("DVIG").Total + mDIAS_DESCUENTO + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total

						mDIAS_PERCEPCION = mDIAS_DESCUENTO + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
						mFALTAS = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total

						' Paid days = DVIG + vacation (0 in mode F) + DIASC + DPEND + SEPD − (DAUS
						' − DIASO), floored at 0 below. Example: DVIG 15, DAUS 2, DIASO 1 and all
						' the rest 0 give 14. This value replaces the sum assigned a few lines
						' above.
						mDIAS_PAGADOS = mCONCEPTOS("DVIG").Total + mDIAS_PERCEPCION - mFALTAS

						' DIAS PAGADOS
						'-----------------------------------------------------------------------------------------------
						If mDIAS_PAGADOS <= 0 Then
							mDIAS_PAGADOS = 0
						End If

						' Worker types that start with S use FondoAhorroSp, and all others use
						' FondoAhorroCp.
						If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
							mPORCENTAJE = gPARAMS02.FondoAhorroSp
						Else
							mPORCENTAJE = gPARAMS02.FondoAhorroCp
						End If
						' Contribution = daily wage × paid days × factor; with a factor held as
						' 0.13, 200 × 14 × 0.13 = 364. Cap1 stores the paid days, not an amount.
						mBASE = mTRABAJADOR.SueldoDiario * mDIAS_PAGADOS * mPORCENTAJE
						.Item("42").Cap1 = mDIAS_PAGADOS
						.Item("42").Total = mBASE
						If MOD_CALCULO = "F" And Not .Item("42").IsFiniquito Then
							mBASE = 0
							.Item("42").Cap1 = mBASE
							.Item("42").Cap2 = mBASE
							.Item("42").Cap3 = mBASE
							.Item("42").Total = mBASE
							.Item("42").Capturado = False
						End If
						' The amount is first limited to the prorated taxable ceiling. The exempt
						' part is then the smaller of that amount and the remaining exempt
						' ceiling: with 364 and 1400 left, all 364 is exempt; with 200 left, 200
						' is exempt.
						If mBASE > mMAX_GRAVADO Then
							mBASE = mMAX_GRAVADO
						End If
						If mBASE > mMAX_EXENTO Then
							.Item("42").Exento = mMAX_EXENTO
						Else
							.Item("42").Exento = mBASE
						End If
					End If
					' Total is rewritten from mBASE, so in the computed path the stored Total is
					' the amount after the ceiling limit, not the raw contribution.
					.Item("42").Total = mBASE

					' EX42 copies the exempt part, and PSGR accumulates the taxable remainder
					' Total − EX42: with 364 in total and 200 exempt, 164 is added.
					.Item("EX42").Total = .Item("42").Exento

					'-----------------------------------------------------------------------------------------
					.Item("PSGR").Total = .Item("PSGR").Total + (.Item("42").Total - .Item("EX42").Total)
					'-----------------------------------------------------------------------------------------

					' SE NORMALIZA PARA QUE MARQUE CERO EN EL FONDO DE AHORRO FINIQUITO Y OTRAS NOMINAS

					If mPERIODO.TipoNomina = 6 Then
						' For payroll type 6 this reset comes after the PSGR addition above, which
						' this block does not change.
						.Item("42").Total = 0
						.Item("EX42").Total = 0
						.Item("42").Exento = 0
						.Item("42").Gravado = 0
					End If

					If mTRABAJADOR.ClaveCompania.Trim = "001" Then
						' Single quotes in the worker key are doubled so the DataTable.Select
						' filter stays a valid string literal. Only the first matching row is
						' read, and a DBNull flag counts as False.
						Dim rows() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "'")

						Dim mCOMP_EJECUTIVA As Boolean = False
						If rows.Length > 0 Then
							mCOMP_EJECUTIVA = IIf(Not IsDBNull(rows(0)("COMP_EJECUTIVA")), rows(0)("COMP_EJECUTIVA"), False)
						End If

						' For flagged workers a positive concept 13 is reduced by the savings fund
						' Total and made fully taxable: 13 = 5000 and 42 = 364 leave 4636. If
						' payroll type 6 set 42 to zero, nothing is subtracted.
						If mCOMP_EJECUTIVA Then
							If .Item("13").Total > 0 Then
								.Item("13").Total -= .Item("42").Total
								.Item("13").Exento = 0
								.Item("13").Gravado = .Item("13").Total - .Item("13").Exento
							End If
						End If
					End If


				End With

				'-------------------------------------------------------------------------------------------------------------------------
			End With
		Catch ex As Exception
			MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' When captured, takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if all three are zero;
	''' without a capture Total is left unchanged. Exento and Gravado are both set to 0, and no
	''' accumulator such as PGR1 is updated.
	''' </summary>
	Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
								ByVal mPERIODO As CLS_PERIODO, _
								ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
								ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
								ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
								ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'********************************************************************************
		' HABILITADO: 2010-01-08
		'********************************************************************************
		Dim rLiqFA As CLS_CONCEPTO

		Try
			With mCONCEPTOS
				rLiqFA = .Item("42A")
				If rLiqFA.Capturado Then
					If rLiqFA.Cap1 <> 0 Then
						rLiqFA.Total = rLiqFA.Cap1
					ElseIf rLiqFA.Cap2 <> 0 Then
						rLiqFA.Total = rLiqFA.Cap2
					ElseIf rLiqFA.Cap3 <> 0 Then
						rLiqFA.Total = rLiqFA.Cap3
					Else
						rLiqFA.Total = 0
					End If
				End If
				rLiqFA.Exento = 0
				rLiqFA.Gravado = 0
			End With
		Catch Exc As Exception
			MessageBox.Show("p_42A_InteresesFondoAhorro : " & Exc.Message)
		End Try
	End Function


	''' <summary>
	''' Follows the captured-only rule of 41D. p_43_LiquidacionFondoAhorroTrabajador also writes
	''' concept 43, so whichever of the two runs last sets its Total.
	''' </summary>
	Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									ByVal mPERIODO As CLS_PERIODO, _
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS
				If .Item("43").Capturado Then
					.Item("43").Total = .Item("43").Cap1
				End If

				' CALCULO DEL NUEVO PGR 1
				'-----------------------------------------------------------------------------------------
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total
				'-----------------------------------------------------------------------------------------

				.Item("43").Exento = 0
				.Item("43").Gravado = .Item("43").Total - .Item("43").Exento
			End With
		Catch Exc As Exception
			MessageBox.Show("p_43_ValesGasolina_() : " & Exc.Message)
		End Try

	End Function

	''' <summary>
	''' Uses the first non-zero capture. Otherwise it uses the balance of concept 54 from mSALDOS
	''' when that entry exists, and with no entry Total stays as it was. The whole amount is exempt
	''' and is copied into EX44.
	''' </summary>
	Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									ByVal mPERIODO As CLS_PERIODO, _
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
									ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
									ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
									ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'********************************************************************************
		' HABILITADO: 2010-01-25
		'********************************************************************************
		Dim rDEVFA As CLS_CONCEPTO

		Try
			With mANUALES
				rDEVFA = mCONCEPTOS("44")
				If rDEVFA.Capturado Then
					If rDEVFA.Cap1 <> 0 Then
						rDEVFA.Total = rDEVFA.Cap1
					ElseIf rDEVFA.Cap2 <> 0 Then
						rDEVFA.Total = rDEVFA.Cap2
					ElseIf rDEVFA.Cap3 <> 0 Then
						rDEVFA.Total = rDEVFA.Cap3
					Else
						rDEVFA.Total = 0
					End If
				Else
					If mSALDOS.Item("54") IsNot Nothing Then
						rDEVFA.Total = mSALDOS.Item("54").Saldo
					End If
				End If
				mCONCEPTOS("EX44").Total = rDEVFA.Total
				rDEVFA.Exento = rDEVFA.Total
				rDEVFA.Gravado = 0
			End With
		Catch Exc As Exception
			MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & Exc.Message)
		End Try
	End Function

	''' <summary>
	''' Follows the same rules as p_44_DevolucionFondoAhorroTrabajador for 44A, reading the 54A
	''' balance and copying the result into EX44A.
	''' </summary>
	Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									ByVal mPERIODO As CLS_PERIODO, _
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
									ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
									ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
									ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'********************************************************************************
		' HABILITADO: 2010-01-25
		'********************************************************************************
		Dim rDEVFA As CLS_CONCEPTO

		Try
			With mANUALES
				rDEVFA = mCONCEPTOS("44A")
				If rDEVFA.Capturado Then
					If rDEVFA.Cap1 <> 0 Then
						rDEVFA.Total = rDEVFA.Cap1
					ElseIf rDEVFA.Cap2 <> 0 Then
						rDEVFA.Total = rDEVFA.Cap2
					ElseIf rDEVFA.Cap3 <> 0 Then
						rDEVFA.Total = rDEVFA.Cap3
					Else
						rDEVFA.Total = 0
					End If
				Else
					If mSALDOS.Item("54A") IsNot Nothing Then
						rDEVFA.Total = mSALDOS.Item("54A").Saldo
					End If
				End If
				mCONCEPTOS("EX44A").Total = rDEVFA.Total
				rDEVFA.Exento = rDEVFA.Total
				rDEVFA.Gravado = 0
			End With
		Catch Exc As Exception
			MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & Exc.Message)
		End Try
	End Function

	''' <summary>
	''' Without a capture, concept 43 is the annual accumulation of 54 minus half of concept 71's
	''' current Total: 10000 − 1000 / 2 = 9500. Exento and Gravado are not set by this function.
	''' </summary>
	Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
								ByVal mPERIODO As CLS_PERIODO, _
								ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
								ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
								ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
								ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'********************************************************************************
		' HABILITADO: 2010-01-08
		'********************************************************************************
		Dim rLiqFA As CLS_CONCEPTO

		Try
			With mCONCEPTOS
				rLiqFA = .Item("43")
				If rLiqFA.Capturado Then
					If rLiqFA.Cap1 <> 0 Then
						rLiqFA.Total = rLiqFA.Cap1
					ElseIf rLiqFA.Cap2 <> 0 Then
						rLiqFA.Total = rLiqFA.Cap2
					ElseIf rLiqFA.Cap3 <> 0 Then
						rLiqFA.Total = rLiqFA.Cap3
					Else
						rLiqFA.Total = 0
					End If
				Else
					rLiqFA.Total = .Item("54").AcumuladoAnual - (.Item("71").Total / 2)
				End If
			End With
		Catch Exc As Exception
			MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & Exc.Message)
		End Try
	End Function

	''' <summary>
	''' Follows the same rules as the worker liquidation for 43A, using the annual accumulation of
	''' 54A minus half of concept 71's Total.
	''' </summary>
	Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
								ByVal mPERIODO As CLS_PERIODO, _
								ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
								ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
								ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
								ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		'********************************************************************************
		' HABILITADO: 2010-01-08
		'********************************************************************************
		Dim rLiqFA As CLS_CONCEPTO

		Try
			With mCONCEPTOS
				rLiqFA = .Item("43A")
				If rLiqFA.Capturado Then
					If rLiqFA.Cap1 <> 0 Then
						rLiqFA.Total = rLiqFA.Cap1
					ElseIf rLiqFA.Cap2 <> 0 Then
						rLiqFA.Total = rLiqFA.Cap2
					ElseIf rLiqFA.Cap3 <> 0 Then
						rLiqFA.Total = rLiqFA.Cap3
					Else
						rLiqFA.Total = 0
					End If
				Else
					rLiqFA.Total = .Item("54A").AcumuladoAnual - (.Item("71").Total / 2)
				End If
			End With
		Catch Exc As Exception
			MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & Exc.Message)
		End Try
	End Function

	''' <summary>
	''' Merges concepts 44, 44A and 28 into 44Z and then sets their Totals to 0, so it must run
	''' after p_44 and p_44A. A second pass would sum zeros and leave 44Z at 0. With a capture it
	''' takes the first non-zero Cap, and if all are zero Total is unchanged. EX44, EX44A and the
	''' exempt fields of 44 and 44A are not cleared here.
	''' </summary>
	Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									ByVal mPERIODO As CLS_PERIODO, _
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		'********************************************************************************
		' HABILITADO: 2012-06-23
		'********************************************************************************
		Try
			With mCONCEPTOS
				If .Item("44Z").Capturado Then
					If .Item("44Z").Cap1 <> 0 Then
						.Item("44Z").Total = .Item("44Z").Cap1
					ElseIf .Item("44Z").Cap2 <> 0 Then
						.Item("44Z").Total = .Item("44Z").Cap2
					ElseIf .Item("44Z").Cap3 <> 0 Then
						.Item("44Z").Total = .Item("44Z").Cap3
					End If
				Else
					' CALCULO DEL CONCEPTO
					'-----------------------------------------------------------------------------------------
					.Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
				End If
				'-----------------------------------------------------------------------------------------
				.Item("44").Total = 0
				.Item("44A").Total = 0
				.Item("28").Total = 0
				'-----------------------------------------------------------------------------------------

				.Item("44Z").Exento = 0
				.Item("44Z").Gravado = 0
			End With
		Catch Exc As Exception
			MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & Exc.Message)
		End Try
	End Function


#End Region



End Class
