' Adds per-concept payroll formulas to CLS_TORMEVIO. Each one reads a worker, a period and a
' concept collection keyed by code strings, and writes the concept's Total, Exento and Gravado. A
' captured concept takes its amount from Cap1–Cap3. Otherwise the amount comes from day counters
' such as DVIG, DPEND, DAUS and DIASO, scaled by rates in gPARAMS02. Several formulas add to the
' shared running totals PGR1 and PSGR with +=, so each call adds again. p_44Z_LIQFAEMPTRAB_ reads
' and then zeroes concepts 44, 44A and 28, so those must be computed before it. Any exception is
' shown in a message box, and concepts already updated in that call keep their new values.
Imports System.Windows.Forms


Partial Public Class CLS_TORMEVIO
	Implements I_FORMULARIO



	''' <summary>
	''' A captured amount prefers Cap2 and falls back to Cap1 when Cap2 is zero. Otherwise only
	''' workers with TipoFactor "SAO" get a computed value: for example, SueldoDiario 300,
	''' PremioAsistenciaSp 0.1 and days 15 + 0 − 2 give 300 × 0.1 × 13 = 390. The whole amount is
	''' taxable.
	''' </summary>
	Public Function p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			With mCONCEPTOS
				If .Item("41A").Capturado Then
					If .Item("41A").Cap2 <> 0 Then
						.Item("41A").Total = .Item("41A").Cap2
					Else
						.Item("41A").Total = .Item("41A").Cap1
					End If
				Else
					If mTRABAJADOR.TipoFactor.Trim = "SAO" Then
						.Item("41A").Total = (mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaSp * (.Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total))
					End If
				End If
				.Item("41A").Exento = 0
				.Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Only a captured Cap1 sets the Total; when not captured the Total is left as it was, and all
	''' of it is taxable.
	''' </summary>
	Public Function p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			With mCONCEPTOS
				If .Item("41B").Capturado Then .Item("41B").Total = .Item("41B").Cap1
				.Item("41B").Exento = 0
				.Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' A captured Cap1 is a number of days, not an amount: Cap1 2 with SueldoDiario 400 gives 800.
	''' The result is also copied into concept 40B, which is fully taxable.
	''' </summary>
	Public Function p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			With mCONCEPTOS
				Dim nDIAS As Double
				If .Item("41C").Capturado Then
					.Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario

					.Item("40B").Total = .Item("41C").Total
					.Item("40B").Exento = 0.0#
					.Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

				Else
					' The automatic premium needs all of these at once: company "002", factor
					' category "S", worker type SNA or SPA, and department 304 or 1022.
					If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" _
						And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") _
						And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
						.Item("41C").Total = mTRABAJADOR.SueldoDiario
						' One day's salary is granted and then cancelled if DAUS differs from
						' DIASO or DIASR is non-zero. DAUS 1 with DIASO 1 keeps it; DAUS 2 with
						' DIASO 1 drops it to zero.
						nDIAS = .Item("DAUS").Total - .Item("DIASO").Total
						If nDIAS <> 0.0# Or .Item("DIASR").Total <> 0.0# Then .Item("41C").Total = 0.0#

						.Item("40B").Total = .Item("41C").Total
						.Item("40B").Exento = 0.0#
						.Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

					End If
				End If
				' PGR1 is added to in every branch, even when 41C stays zero.
				.Item("PGR1").Total += .Item("41C").Total
				.Item("41C").Exento = 0
				.Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Captured Cap1 replaces the Total; the result is added to PGR1 and treated as fully taxable.
	''' </summary>
	Public Function p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("41D").Capturado Then .Item("41D").Total = .Item("41D").Cap1
				.Item("PGR1").Total += .Item("41D").Total
				.Item("41D").Exento = 0
				.Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Same pattern as 41D: Cap1 when captured, added to PGR1, all taxable.
	''' </summary>
	Public Function p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("41E").Capturado Then .Item("41E").Total = .Item("41E").Cap1
				.Item("PGR1").Total += .Item("41E").Total
				.Item("41E").Exento = 0
				.Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' The savings fund. It takes the amount from a capture or computes it from paid days, clips it
	''' to a prorated cap, and splits off the part that is still exempt under this month's limit. It
	''' also adds the taxable part to PSGR and may fill concept 13.
	''' </summary>
	Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)

		Dim iUMA As Double
		Dim EX42_MENSUAL As Double
		Dim nUMA_A_EXENTAR As Double
		Dim sFONDO_A_EXENTAR As Double
		Dim nDIASFondo As Integer
		Dim nFONDO_AHORRO As Double
		Dim nDIAS_SUELDO As Double
		Dim DVAC As Double = 0
		Dim DIASD, DIASX As Double
		Dim nPorcentajeFA As Double
		Dim nSALARIO_DIARIO As Double
		Dim nEXENTO_DIARIO As Double

		Try
			With mPERIODO

				With mTRABAJADOR
					With mANUALES
						With mCONCEPTOS

							' AplicaUma "SI" selects the UMA daily value as the base for the cap,
							' and the Exento_UMA flag picks the base for the exempt limit; both
							' fall back to SalarioMinimoDf.
							iUMA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
							nEXENTO_DIARIO = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

							DVAC = .Item("DVAC").Total
							' In "F" mode, vacation days are left out of the prorated cap.
							If MOD_CALCULO = "F" Then
								DVAC = 0.0#
							End If

							' Cap = base × 30 × 10 × 0.13, spread over 30 days and multiplied by
							' the period's days. For example, base 100 gives 3900, or 130 a day;
							' over 15 days that is 1950.
							nSALARIO_DIARIO = (iUMA * 30 * 10 * 0.13)
							nSALARIO_DIARIO = (nSALARIO_DIARIO / 30) * (.Item("DVIG").Total + DVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
							' The monthly exempt limit uses the same formula, minus the EX42
							' already accumulated this month, and is floored at zero: 3900 − 2500
							' leaves 1400.
							EX42_MENSUAL = (nEXENTO_DIARIO * 30 * 10 * 0.13)
							EX42_MENSUAL -= mANUALES("EX42").AcumuladoMensual
							EX42_MENSUAL = IIf(EX42_MENSUAL <= 0, 0, EX42_MENSUAL)


							nDIASFondo = mPERIODO.Dias

							' A non-zero Cap1 is the amount; a zero Cap1 makes the fund zero even
							' though the concept is captured.
							If .Item("42").Capturado Then
								If .Item("42").Cap1 <> 0 Then
									.Item("42").Total = .Item("42").Cap1
									nFONDO_AHORRO = .Item("42").Total
								Else
									nFONDO_AHORRO = 0.0#
									.Item("42").Total = nFONDO_AHORRO

								End If

								' In "F" mode, unless the concept is flagged IsFiniquito, all
								' captures are wiped and Capturado is cleared, so the fund is
								' zero.
								If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
									nFONDO_AHORRO = 0.0#
									.Item("42").Cap1 = nFONDO_AHORRO
									.Item("42").Cap2 = nFONDO_AHORRO
									.Item("42").Cap3 = nFONDO_AHORRO
									.Item("42").Total = nFONDO_AHORRO
									.Item("42").Capturado = False
								End If

								' A captured amount is exempt up to the monthly exempt cap.
								' The prorated cap applies only in the calculated branch.
								.Item("42").Exento = IIf(nFONDO_AHORRO > EX42_MENSUAL, EX42_MENSUAL, nFONDO_AHORRO)
							Else
								' Each key is wrapped in commas before the search, so "12" cannot
								' match inside "120". The parameter lists need leading and
								' trailing commas for their first and last entries to match.
								' Exiting here leaves concept 42, PSGR and concept 13 untouched.
								If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
								If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
								nDIAS_SUELDO = (.Item("DVIG").Total + DVAC + .Item("SEPD").Total + .Item("DPEND").Total)

								' Paid days = DVIG + DVAC + DIASC + DPEND + SEPD − (DAUS − DIASO),
								' floored at zero. For example, DVIG 15, DAUS 2 and DIASO 1 give
								' 14.
								DIASD = DVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
								DIASX = .Item("DAUS").Total - .Item("DIASO").Total
								nDIAS_SUELDO = (.Item("DVIG").Total + DIASD) - DIASX

								If nDIAS_SUELDO <= 0 Then nDIAS_SUELDO = 0
								' Worker types starting with "S" use FondoAhorroSp; all others use
								' FondoAhorroCp.
								If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
									nPorcentajeFA = gPARAMS02.FondoAhorroSp
								Else
									nPorcentajeFA = gPARAMS02.FondoAhorroCp
								End If
								' SueldoDiario 500 × 14 days × 0.13 gives 910.
								nFONDO_AHORRO = mTRABAJADOR.SueldoDiario * nDIAS_SUELDO * nPorcentajeFA

								' Cap1 stores the day count used, not a money amount.
								.Item("42").Cap1 = nDIAS_SUELDO
								.Item("42").Total = nFONDO_AHORRO
								If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
									nFONDO_AHORRO = 0.0#
									.Item("42").Cap1 = nFONDO_AHORRO
									.Item("42").Cap2 = nFONDO_AHORRO
									.Item("42").Cap3 = nFONDO_AHORRO
									.Item("42").Total = nFONDO_AHORRO
									.Item("42").Capturado = False
								End If

								' The amount is clipped to the prorated cap, and then the exempt
								' part is the smaller of the amount and the monthly exempt limit.
								If nFONDO_AHORRO > nSALARIO_DIARIO Then nFONDO_AHORRO = nSALARIO_DIARIO
								If nFONDO_AHORRO > EX42_MENSUAL Then
									.Item("42").Exento = EX42_MENSUAL
								Else
									.Item("42").Exento = nFONDO_AHORRO
								End If
							End If
							' Both branches end here, so the Total written is the clipped value,
							' replacing the unclipped Total set in the calculated branch.
							.Item("42").Total = nFONDO_AHORRO
							' EX42 carries the exempt part; its monthly accumulation in mANUALES
							' is what the monthly limit subtracts.
							.Item("EX42").Total = .Item("42").Exento

							.Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

							Dim EXTRAS() As DataRow
							Dim COMP_EJECUTIVA As Boolean = False

							' Only the first matching row is read; a DBNull flag counts as False.
							EXTRAS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
							If EXTRAS.Length > 0 Then COMP_EJECUTIVA = IIf(IsDBNull(EXTRAS(0)("COMP_EJECUTIVA")) = False, EXTRAS(0)("COMP_EJECUTIVA"), False)

							' For flagged workers whose concept 13 is still zero, concept 13 gets
							' the smaller of 13% of concept 01 and the prorated cap, minus the
							' fund. For example, 01 = 10000 gives 1300, below a 1950 cap, so 1300
							' − 910 = 390, all taxable.
							If COMP_EJECUTIVA And .Item("13").Total = 0 Then
								If .Item("01").Total * 0.13 < nSALARIO_DIARIO Then
									.Item("13").Total = (.Item("01").Total * 0.13) - nFONDO_AHORRO
								Else
									.Item("13").Total = nSALARIO_DIARIO - nFONDO_AHORRO
								End If
								.Item("13").Gravado = .Item("13").Total
								.Item("13").Exento = 0
							End If

							' For payroll type 6, the fund and its exempt mirror are zeroed at the
							' end, after PSGR and concept 13 have already used them.
							If mPERIODO.TipoNomina = 6 Then
								.Item("42").Total = 0.0#
								.Item("EX42").Total = 0.0#
								.Item("42").Exento = 0.0#
								.Item("42").Gravado = 0.0#
							End If

						End With
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
		End Try

	End Function


	''' <summary>
	''' Captured interest takes the first non-zero of Cap1, Cap2 and Cap3, or zero if all are zero.
	''' It is recorded as neither exempt nor taxable.
	''' </summary>
	Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS("42A")
				If .Capturado Then
					If .Cap1 <> 0 Then
						.Total = .Cap1
					Else
						If .Cap2 <> 0 Then
							.Total = .Cap2
						Else
							If .Cap3 <> 0 Then
								.Total = .Cap3
							Else
								.Total = 0
							End If
						End If
					End If
				End If
				.Exento = 0
				.Gravado = 0
			End With
		Catch ex As Exception
			MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Cap1 when captured, added to PGR1, all taxable.
	''' </summary>
	Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1
				.Item("PGR1").Total += .Item("43").Total
				.Item("43").Exento = 0
				.Item("43").Gravado = .Item("43").Total - .Item("43").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' If not captured, the Total comes from the "54" balance when one exists; otherwise the
	''' previous Total stays. The whole amount is exempt and mirrored in EX44.
	''' </summary>
	Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim nLIQ_FA_TRABAJADOR As Double

		Try
			With mANUALES
				With mCONCEPTOS("44")
					If .Capturado Then
						If .Cap1 <> 0 Then
							.Total = .Cap1
						Else
							If .Cap2 <> 0 Then
								.Total = .Cap2
							Else
								If .Cap3 <> 0 Then
									.Total = .Cap3
								Else
									.Total = 0
								End If
							End If
						End If
					Else
						If mSALDOS("54") IsNot Nothing Then .Total = mSALDOS("54").Saldo
					End If
					mCONCEPTOS("EX44").Total = .Total
					.Exento = .Total
					.Gravado = 0
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Same as concept 44, but it reads the "54A" balance and mirrors into EX44A.
	''' </summary>
	Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim nLIQ_FA_TRABAJADOR As Double

		Try
			With mANUALES
				With mCONCEPTOS("44A")
					If .Capturado Then
						If .Cap1 <> 0 Then
							.Total = .Cap1
						Else
							If .Cap2 <> 0 Then
								.Total = .Cap2
							Else
								If .Cap3 <> 0 Then
									.Total = .Cap3
								Else
									.Total = 0
								End If
							End If
						End If
					Else
						If mSALDOS("54A") IsNot Nothing Then .Total = mSALDOS("54A").Saldo
					End If
					mCONCEPTOS("EX44A").Total = .Total
					.Exento = .Total
					.Gravado = 0
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' When not captured, the Total is the annual accumulation of concept 54 minus half of concept
	''' 71: for example, 12000 − 800 / 2 = 11600. Exento and Gravado are not set here.
	''' </summary>
	Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS("43")
				If .Capturado Then
					If .Cap1 <> 0 Then
						.Total = .Cap1
					Else
						If .Cap2 <> 0 Then
							.Total = .Cap2
						Else
							If .Cap3 <> 0 Then
								.Total = .Cap3
							Else
								.Total = 0
							End If
						End If
					End If
				Else
					.Total = (mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2))
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same as concept 43 but based on concept 54A.
	''' </summary>
	Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS("43A")
				If .Capturado Then
					If .Cap1 <> 0 Then
						.Total = .Cap1
					Else
						If .Cap2 <> 0 Then
							.Total = .Cap2
						Else
							If .Cap3 <> 0 Then
								.Total = .Cap3
							Else
								.Total = 0
							End If
						End If
					End If
				Else
					.Total = (mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2))
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Unlike the other captures, all-zero captures leave the previous Total in place. When not
	''' captured, the Total is the sum of 44, 44A and 28.
	''' </summary>
	Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
					.Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
				End If

				' The parts are zeroed after being merged, so they are not paid twice, and a
				' second call sees zeros.
				.Item("44").Total = 0
				.Item("44A").Total = 0
				.Item("28").Total = 0

				.Item("44Z").Exento = 0
				.Item("44Z").Gravado = 0
			End With
		Catch ex As Exception
			MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
		End Try
	End Function


	Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim nTOPE_MENSUAL As Double
		Dim EX49_MENSUAL As Double
		Dim sVALES_DESPENSA As Double
		Dim sEXENTO As Double
		Dim iUMA As Double
		Dim VD_Diario As Double = 0.0#

		Try
			With mPERIODO
				With mTRABAJADOR
					With mCONCEPTOS
						Dim ValesDiario As Double
						Dim DVAC As Double
						' Days = DVIG + DVAC + SEPD + DPEND − (DAUS − DIASO).
						Dim DIAS_MAXIMOS As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
						DIAS_MAXIMOS -= .Item("DAUS").Total - .Item("DIASO").Total
						' A worker hired inside the period counts days from the hire date to the
						' period end, inclusive: hired on the 10th with a period ending on the
						' 15th gives 6.
						If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
							DIAS_MAXIMOS = (DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
						End If
						Dim DIAS_MAXIMOS_O As Double
						With mANUALES
							DIAS_MAXIMOS_O = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
							DIAS_MAXIMOS_O -= .Item("DAUS").AcumuladoMensual - .Item("DIASO").AcumuladoMensual
						End With

						Dim DIAS_MAXIMOS_T As Double = DIAS_MAXIMOS + DIAS_MAXIMOS_O

						Dim nFACTOR_VACACIONAL As Double
						Dim nDIAS_VACACIONES As Double
						Dim nSALARIO_DIARIO_VACACIONES As Double

						Dim nDIEZ_DIAS_UMA As Double
						Dim nNumDias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

						iUMA = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
						VD_Diario = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

						' The computed amount is capped at the base times (15 + DPEND): 100 × 15 =
						' 1500.
						nDIEZ_DIAS_UMA = iUMA * (15 + .Item("DPEND").Total)
						' The exempt limit is 30 days of the exempt base minus this month's
						' accumulated EX49, floored at zero.
						EX49_MENSUAL = VD_Diario * 30
						EX49_MENSUAL -= mANUALES("EX49").AcumuladoMensual
						EX49_MENSUAL = IIf(EX49_MENSUAL <= 0, 0, EX49_MENSUAL)

						ValesDiario = 0.0#
						' A captured Cap1 is the full amount and is not held to the 15-day cap.
						If .Item("45").Capturado Then
							ValesDiario = .Item("45").Cap1
							If ValesDiario > EX49_MENSUAL Then
								sEXENTO = EX49_MENSUAL
							Else
								sEXENTO = ValesDiario
							End If
						Else
							' CER, CJL and CAQ use the Cp factor and SAO uses the Sp factor. Any
							' other type leaves the amount at zero, so nothing is written. For
							' example, base 100 × 0.4 × 14 days gives 560.
							Select Case mTRABAJADOR.TipoTrabajador.Trim
								Case "CER"
									nFACTOR_VACACIONAL = gPARAMS02.ValesDespensaCp
									nSALARIO_DIARIO_VACACIONES = iUMA * nFACTOR_VACACIONAL
									sVALES_DESPENSA = nSALARIO_DIARIO_VACACIONES * DIAS_MAXIMOS
								Case "CJL"
									nFACTOR_VACACIONAL = gPARAMS02.ValesDespensaCp
									nSALARIO_DIARIO_VACACIONES = iUMA * nFACTOR_VACACIONAL
									sVALES_DESPENSA = nSALARIO_DIARIO_VACACIONES * DIAS_MAXIMOS
								Case "CAQ"
									nFACTOR_VACACIONAL = gPARAMS02.ValesDespensaCp
									nSALARIO_DIARIO_VACACIONES = iUMA * nFACTOR_VACACIONAL
									sVALES_DESPENSA = nSALARIO_DIARIO_VACACIONES * DIAS_MAXIMOS
								Case "SAO"
									nFACTOR_VACACIONAL = gPARAMS02.ValesDespensaSp
									nSALARIO_DIARIO_VACACIONES = iUMA * nFACTOR_VACACIONAL
									sVALES_DESPENSA = nSALARIO_DIARIO_VACACIONES * DIAS_MAXIMOS
							End Select

							ValesDiario = sVALES_DESPENSA
							If ValesDiario > nDIEZ_DIAS_UMA Then ValesDiario = nDIEZ_DIAS_UMA
							If ValesDiario > EX49_MENSUAL Then
								sEXENTO = EX49_MENSUAL
							Else
								sEXENTO = ValesDiario
							End If
						End If
						' Only a positive amount is written. Concepts 49 and EX49 both receive the
						' exempt part, and the taxable rest is added to PSGR.
						If ValesDiario > 0.0# Then
							.Item("45").Total = ValesDiario
							.Item("45").Exento = sEXENTO
							.Item("49").Total = sEXENTO
							.Item("EX49").Total = sEXENTO
							.Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
						End If
					End With
				End With
			End With
		Catch ex As Exception
			' The message includes the worker key, which points to the record that failed.
			MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

End Class
