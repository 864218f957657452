' Computes one worker's settlement run. ProcesarCalculoFiniquito calls the steps in a fixed order:
' day counts first, then perceptions, exempt and taxable totals, deductions with income tax,
' provisions, and finally the net amount. Every step works on the same concept collection, so a
' later step reads Totals that earlier steps wrote. Many perception steps add their taxable part
' to PGR1. Many also split a Total into Exento and Gravado against a daily minimum from gPARAMS02,
' chosen by the concept's Exento_UMA or AplicaUma flag. Dates, the finiquito key and seniority
' figures come from the CLS_FINIQUITO; balances come from the saldo collection, and month or year
' accumulations from the anuales collection.
Imports System.Windows.Forms

''' <summary>
''' Final settlement formulas on top of CLS_CRYSTAL_LANRANIA_512. Each method reads and writes
''' concepts in the shared collection by code. A set Capturado flag makes the Cap values replace
''' the computed amount. Each method catches its own errors and shows a message, so a failed
''' step leaves its concepts as they were while later steps still run.
''' </summary>
Public Class CLS_CRYSTAL_LANRANIA_512_fin
	Inherits LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_LANRANIA_512

	Private OPERACION As String

	''' <summary>
	''' Computes overtime concepts 10 (double), 11 (triple), 17 and 18, together with their exempt
	''' companions EX10, EX17 and EX18. Concepts 10, 17 and 18 share one exempt ceiling: 17 may use
	''' only what EX10 left free, and 18 only what EX10 and EX17 left free. The blocks must
	''' therefore keep this order.
	''' </summary>
	Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										ByVal mPERIODO As CLS_PERIODO, _
										ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
										ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
				Dim mPER As CLS_PERIODO = mPERIODO
				' Concepts 10, 11 and EX10 are reset here, so if they are not Capturado they end
				' at zero. Concepts 17, 18, EX17 and EX18 are not reset and keep whatever values
				' they already held.
				.Item("10").Total = 0
				.Item("11").Total = 0
				.Item("EX10").Total = 0
				Dim FACTOR_TIEMPO_EXTRA As Integer

				' Concept 10's Cap1 (hours) decides the factor: below 9 gives 1, and 9 or more
				' gives 2, which doubles the exempt ceiling. The same factor is reused for 17 and
				' 18. Example: Cap1 = 10 gives factor 2, so the ceiling is daily minimum × 5 × 2.
				FACTOR_TIEMPO_EXTRA = IIf(.Item("10").Cap1 < 9, 1, 2)

				Dim mSalarioMinimo, SubtotalExento As Double

				If .Item("10").Capturado Then
					' Exactly one of Cap1 (hours) and Cap2 (amount) must be non-zero. If both or
					' neither are set, Total stays at the 0 set above. Hourly rate is
					' SueldoDiario/8 doubled: SueldoDiario 400, Cap1 3 gives 400/8 × 2 × 3 = 300.
					If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
						.Item("10").Total = (mTRAB.SueldoDiario / 8) * 2 * .Item("10").Cap1
					End If
					If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
						.Item("10").Total = .Item("10").Cap2
					End If

					mSalarioMinimo = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
					' The exempt ceiling is the daily UMA or minimum wage × 5 × factor. Example:
					' daily 100 with factor 1 gives 500.
					SubtotalExento = mSalarioMinimo * 5 * FACTOR_TIEMPO_EXTRA
					'calcula hora menor salario minimo
					If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
						.Item("EX10").Total = .Item("10").Total
						.Item("10").Exento = .Item("10").Total
						.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
					Else
						'5 salarios minimos
						If .Item("10").Total / 2 <= SubtotalExento Then
							.Item("EX10").Total = .Item("10").Total / 2
							.Item("PGR1").Total += .Item("10").Total / 2
							.Item("10").Exento = .Item("10").Total / 2
							.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
						Else
							.Item("EX10").Total = SubtotalExento
							.Item("PGR1").Total += .Item("10").Total - SubtotalExento
							.Item("10").Exento = SubtotalExento
							.Item("10").Gravado = .Item("10").Total - .Item("10").Exento
						End If
					End If
				End If

				' Triple time: SueldoDiario/8 × 3 × Cap1. It has no exempt part, so all of it goes
				' to PGR1. Cap2 is not read for this concept.
				If .Item("11").Capturado Then
					.Item("11").Total = (mTRAB.SueldoDiario / 8) * 3 * .Item("11").Cap1
					.Item("PGR1").Total += .Item("11").Total
					.Item("11").Exento = 0
					.Item("11").Gravado = .Item("11").Total - .Item("11").Exento
				End If

				If .Item("17").Capturado Then
					If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
						' Concept 17 multiplies the full SueldoDiario, not the hourly rate, by 2 ×
						' Cap1.
						.Item("17").Total = mTRAB.SueldoDiario * 2 * .Item("17").Cap1
					End If
					If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
						.Item("17").Total = .Item("17").Cap2
					End If

					mSalarioMinimo = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
					SubtotalExento = mSalarioMinimo * 5 * FACTOR_TIEMPO_EXTRA
					'calcula hora menor salario minimo
					If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
						.Item("EX17").Total = .Item("17").Total
						.Item("17").Exento = .Item("17").Total
						.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
					Else
						'5 salarios minimos
						If .Item("17").Total / 2 + .Item("EX10").Total <= SubtotalExento Then
							.Item("EX17").Total = .Item("17").Total / 2
							.Item("PGR1").Total += .Item("17").Total / 2
							.Item("17").Exento = .Item("17").Total / 2
							.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
						Else
							.Item("EX17").Total = SubtotalExento - .Item("EX10").Total
							.Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
							.Item("17").Exento = SubtotalExento - .Item("EX10").Total
							.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
						End If
					End If
				End If

				If .Item("18").Capturado Then
					If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
						.Item("18").Total = mTRAB.SueldoDiario * 2 * .Item("18").Cap1
					End If
					If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
						.Item("18").Total = .Item("18").Cap2
					End If

					mSalarioMinimo = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
					SubtotalExento = mSalarioMinimo * 5 * FACTOR_TIEMPO_EXTRA
					'calcula hora menor salario minimo
					If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
						.Item("EX18").Total = .Item("18").Total
						.Item("18").Exento = .Item("18").Total
						.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
					Else
						'5 salarios minimos
						If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= SubtotalExento Then
							.Item("EX18").Total = .Item("18").Total / 2
							.Item("PGR1").Total += .Item("18").Total / 2
							.Item("18").Exento = .Item("18").Total / 2
							.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
						Else
							.Item("EX18").Total = SubtotalExento - .Item("EX10").Total - .Item("EX17").Total
							.Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
							.Item("18").Exento = SubtotalExento - .Item("EX10").Total - .Item("EX17").Total
							.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
						End If
					End If
				End If
			End With
		Catch ex As Exception
			' The message names the step. The concepts keep whatever values were written before
			' the exception.
			MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sunday premium 19 and its exempt EX19. The step runs if Cap1, Cap2 or Capturado is set. A
	''' non-zero Cap2 (count of Sundays) takes priority and skips the exclusion and rest-day checks.
	''' Cap1 is used only when Cap2 is zero.
	''' </summary>
	Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
			Dim mPER As CLS_PERIODO = mPERIODO
			With mCONCEPTOS

				If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
					If .Item("19").Cap2 <> 0 Then
						' Total = Sundays × SueldoDiario × PrimaDominical. One daily minimum per
						' Sunday is exempt. Example: Cap2 2, SueldoDiario 500, rate 0.25 gives
						' 250. The exempt cap is 2 × 200 = 400, so all 250 is exempt.
						.Item("19").Total = .Item("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
						Dim SalarioMinimo As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
						' Above the cap, the exempt part is minimum × Sundays and the excess goes
						' to PGR1. Example: Total 600 with cap 400 gives EX19 400, and 200 is
						' added to PGR1.
						If .Item("19").Total > SalarioMinimo * .Item("19").Cap2 Then
							.Item("EX19").Total = SalarioMinimo * .Item("19").Cap2
							.Item("PGR1").Total += .Item("19").Total - (SalarioMinimo * .Item("19").Cap2)
							.Item("19").Exento = SalarioMinimo * .Item("19").Cap2
							.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
						Else
							.Item("EX19").Total = .Item("19").Total
							.Item("19").Exento = .Item("19").Total
							.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
						End If
					Else
						If .Item("19").Cap1 <> 0 Then
							' Exclusion lists are matched by whole entry: the key and the list
							' are wrapped in commas. Exit Function leaves the 19 totals as they
							' were and clears Capturado.
							If mTRAB.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRAB.TipoTrabajador.Trim & ",") <> 0 Then
								.Item("19").Capturado = False
								Exit Function
							End If

							If mTRAB.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRAB.ClaveDepartamento.Trim & ",") <> 0 Then
								.Item("19").Capturado = False
								Exit Function
							End If

							If mTRAB.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRAB.ClavePuesto.Trim & ",") <> 0 Then
								.Item("19").Capturado = False
								Exit Function
							End If

							' A worker whose Descanso1 or Descanso2 is DOMINGO gets no premium.
							' Capturado is cleared, and the 19 totals keep the values they held
							' before.
							If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then
								.Item("19").Capturado = False
								Exit Function
							End If
							' Same formula and exempt split as the Cap2 path, with Cap1 as the
							' Sunday count.
							.Item("19").Total = .Item("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
							Dim SalarioMinimo As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
							If .Item("19").Total > SalarioMinimo * .Item("19").Cap1 Then
								.Item("EX19").Total = SalarioMinimo * .Item("19").Cap1
								.Item("PGR1").Total += .Item("19").Total - (SalarioMinimo * .Item("19").Cap1)
								.Item("19").Exento = SalarioMinimo * .Item("19").Cap1
								.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
							Else
								.Item("EX19").Total = .Item("19").Total
								.Item("19").Exento = .Item("19").Total
								.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
							End If
						End If
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Proportional vacation 20A. When captured, Total is Cap1 days × SueldoDiario, or the amount
	''' in Cap2 if Cap1 is zero, and neither is added to PGR1. Otherwise, any finiquito key other
	''' than F09 accrues days since the last anniversary, while F09 reads a day count for rounded
	''' seniority. At the end, 20A.Cap1 flows into DVACF and possibly into concept 21, so this must
	''' run before p_21_PRIMA_VACACIONAL_FIN_.
	''' </summary>
	Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		Try
			Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
			With mCONCEPTOS
				If .Item("20A").Capturado Then

					If .Item("20A").Cap1 <> 0 Then
						.Item("20A").Total = .Item("20A").Cap1 * mTRAB.SueldoDiario
					Else
						.Item("20A").Total = .Item("20A").Cap2
					End If
					.Item("20A").Exento = 0
					.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

				Else

					If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

						' Concept 21 is cleared so the block at the end of this method can refill
						' it from the computed days.
						.Item("21").Cap1 = 0
						.Item("21").Capturado = False

						Dim mINICIO_ANIO As Double = 0

						Dim Dias As Integer = 0

						' If the leave date is earlier than the anniversary returned by
						' fnUltimoAniversario, the count starts one year earlier instead.
						Dim Fecha_aniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

						If mFINIQUITO.FechaBaja < Fecha_aniversario Then
							Fecha_aniversario = DateAdd(DateInterval.Year, -1, Fecha_aniversario)
						End If

						' The count includes both ends: anniversary 1 March and leave date 31
						' March give 31 days.
						Dias = DateDiff(DateInterval.Day, Fecha_aniversario, mFINIQUITO.FechaBaja) + 1

						' Days accrue at PrestacionVacaciones/365 per day. Example: 12 days of
						' entitlement over 73 days gives 2.4 days, and at SueldoDiario 300 that is
						' 720.
						Dim Factor_prima_vacacional As Double = mTRAB.PrestacionVacaciones / 365

						Dim Dias_Vacaciones As Double = mINICIO_ANIO

						Dias_Vacaciones += Factor_prima_vacacional * Dias

						Dim mVacacionesAnts As Double = Dias_Vacaciones * mTRAB.SueldoDiario
						Dim mPrimaVac As Double = (mVacacionesAnts + .Item("20A").Total) * (mTRAB.PrestacionPrimaVacacional / 100)

						.Item("20A").Cap1 = Dias_Vacaciones
						.Item("20A").Total = mVacacionesAnts

						' Only this branch adds the vacation amount to PGR1. The captured and F09
						' branches leave PGR1 untouched, although all three make 20A fully
						' taxable.
						.Item("PGR1").Total += mVacacionesAnts
						.Item("20A").Exento = 0
						.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

					Else

						.Item("21").Cap1 = 0
						.Item("21").Capturado = False

						' Seniority in years is the inclusive days / 365, rounded by Math.Round
						' (halves go to even), with 0 raised to 1. Examples: 500 days gives 1.37,
						' so 1; 900 days gives 2.47, so 2; 100 days gives 0, so 1.
						Dim ANTIGUEDAD_ As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
						ANTIGUEDAD_ = Math.Round(ANTIGUEDAD_ / 365)
						ANTIGUEDAD_ = Convert.ToInt32(Decimal.Truncate(ANTIGUEDAD_))
						ANTIGUEDAD_ = IIf(ANTIGUEDAD_ <= 0, 1, ANTIGUEDAD_)

						Dim Dias_Vacaciones As Double = 0

						' Only the first row's VACACIONES_DIF is read, and DBNull gives 0. A
						' Nothing table leaves 0 days. An empty table makes Rows(0) throw, so the
						' catch runs and the lines after it are skipped.
						Dim FacDif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ANTIGUEDAD_)
						If FacDif IsNot Nothing Then
							With FacDif
								Dim drf As DataRow = .Rows(0)
								Dias_Vacaciones = IIf(Not IsDBNull(drf("VACACIONES_DIF")), drf("VACACIONES_DIF"), 0)
							End With
						End If

						.Item("20A").Cap1 = Dias_Vacaciones
						.Item("20A").Total = Dias_Vacaciones * mTRAB.SueldoDiario
						.Item("20A").Exento = 0
						.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

					End If

				End If

				' DVACF always receives the days. Concept 21 takes them as Cap1 and is flagged
				' Capturado only if it has no Cap3 and is not already captured. That flag sends
				' p_21 down its captured path.
				mCONCEPTOS.Item("DVACF").Total = .Item("20A").Cap1
				If mCONCEPTOS.Item("21").Cap3 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
					If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
						mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
						mCONCEPTOS.Item("21").Capturado = True
					End If
				End If

			End With
		Catch ex As Exception
			MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Pending vacation balance 20B. Days come from Cap1 when captured. Otherwise they come from
	''' the worker's gdtVACACIONESSALDOS row, and only if PagaVac is "SI". Total = days ×
	''' SueldoDiario, all taxable, and it is not added to PGR1 here.
	''' </summary>
	Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		Try
			Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
			Dim mPER As CLS_PERIODO = mPERIODO
			Dim mFIN As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
			Dim RowsSaldos() As DataRow
			Dim Saldo As Integer = 0
			Dim prestacion As Integer = 0
			Dim duracion As Integer = 0
			If mCONCEPTOS_.Item("20B").Capturado Then
				' CInt rounds the captured days to a whole number with halves going to even, so
				' 2.5 becomes 2.
				Saldo = CInt(mCONCEPTOS_.Item("20B").Cap1)
			Else
				'----recupera saldo---------
				If mFIN.PagaVac = "SI" Then
					' Single quotes are doubled so the key stays a literal inside the
					' DataTable.Select filter. Only the first matching row is used.
					RowsSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFIN.ClaveTrabajador, "'", "''") & "'")
					If RowsSaldos.Length > 0 Then
						Saldo = RowsSaldos(0)("SALDO")
						prestacion = RowsSaldos(0)("PRESTACION")
						duracion = RowsSaldos(0)("DURACION")
						mCONCEPTOS_.Item("20B").Cap1 = Saldo
						mCONCEPTOS_.Item("20B").Cap2 = prestacion
						mCONCEPTOS_.Item("20B").Cap3 = duracion
					End If
				End If
			End If


			' These writes run on every path. A captured concept therefore gets Cap2 and Cap3 set
			' to 0, and with no matching row all three become 0. Example: Saldo 6 at SueldoDiario
			' 350 gives 2100.
			mCONCEPTOS_.Item("20B").Cap1 = Saldo
			mCONCEPTOS_.Item("20B").Cap2 = prestacion
			mCONCEPTOS_.Item("20B").Cap3 = duracion
			mCONCEPTOS_.Item("20B").Total = Saldo * mTRAB.SueldoDiario
			mCONCEPTOS_.Item("20B").Exento = 0
			mCONCEPTOS_.Item("20B").Gravado = mCONCEPTOS_.Item("20B").Total
		Catch ex As Exception
			MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Picks the captured or proportional vacation premium, both inherited. The choice depends on
	''' 21.Capturado or a non-zero Cap3, which p_20A may have just set.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
			Dim mPER As CLS_PERIODO = mPERIODO
			Dim mANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


			If mCONCEPTOS_.Item("21").Capturado Or mCONCEPTOS_.Item("21").Cap3 <> 0 Then
				p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRAB, _
												 mPER, _
												 mCONCEPTOS_, _
												 mANUALES)
			Else
				p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, _
													mPER, _
													mCONCEPTOS_, _
													mANUALES)
			End If


		Catch ex As System.Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Year-end bonus 30 and its exempt EX30. A captured value uses Cap1, or else Cap2, directly as
	''' an amount, not as days. Otherwise, keys other than F09 prorate from the start of the year
	''' less absences, and F09 reads a day count for rounded seniority. Every path then splits Total
	''' against an annual exempt allowance. Nothing is added to PGR1 here.
	''' </summary>
	Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
												ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		Try
			With mCONCEPTOS
				Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
				Dim mPER As CLS_PERIODO = mPERIODO

				If .Item("30").Capturado Then
					If .Item("30").Cap1 <> 0 Then
						.Item("30").Total = .Item("30").Cap1
					Else
						If .Item("30").Cap2 <> 0 Then
							.Item("30").Total = .Item("30").Cap2
						Else
							.Item("30").Total = 0
						End If
					End If
				Else

					If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

						' The year start is 1 January of the year of the leaving date.
						' When the hire date falls later in that year, counting starts at
						' hiring.
						Dim INICIO_ANIO As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
						If mFINIQUITO.FechaIngreso >= INICIO_ANIO Then INICIO_ANIO = mFINIQUITO.FechaIngreso
						Dim AUSENCIAS_ As Integer = 0
						' Absences are rows of type F, P, X or S dated from the start through the
						' leave date, one row per day. Dates go inside # in MM/dd/yyyy form, as
						' DataTable expressions require.
						Dim AUSENTISMOS As DataTable = mTRAB.GetAusentismos
						If AUSENTISMOS IsNot Nothing Then
							Dim FILTRO As String = "(fecha_ausentismo>=#" & Format(INICIO_ANIO, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
							Dim ROWS() As DataRow = AUSENTISMOS.Select(FILTRO)
							AUSENCIAS_ = ROWS.Length
						End If

						' Example: 1 January to 31 March gives 90 days (non-leap year), less 2
						' absences = 88. With PrestacionAguinaldo 15 that is 15/365 × 88 ≈ 3.62
						' days, and at SueldoDiario 300 ≈ 1084.93.
						Dim DIAS As Integer = DateDiff(DateInterval.Day, INICIO_ANIO, mFINIQUITO.FechaBaja) + 1
						DIAS -= AUSENCIAS_

						Dim FACTOR As Double = mTRAB.PrestacionAguinaldo / 365
						Dim DIAS_AGUINALDO As Integer = DIAS
						Dim AGUINALDO As Double = FACTOR * DIAS_AGUINALDO * mTRAB.SueldoDiario


						.Item("30").Cap1 = FACTOR * DIAS_AGUINALDO
						.Item("30").Total = AGUINALDO

					Else

						' Same seniority rounding as in p_20A: inclusive days / 365, rounded half
						' to even, with a floor of 1.
						Dim ANTIGUEDAD_ As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
						ANTIGUEDAD_ = Math.Round(ANTIGUEDAD_ / 365)
						ANTIGUEDAD_ = Convert.ToInt32(Decimal.Truncate(ANTIGUEDAD_))
						ANTIGUEDAD_ = IIf(ANTIGUEDAD_ <= 0, 1, ANTIGUEDAD_)

						Dim DIAS_AGUINALDO As Integer = 0

						' Only the first row's AGUINALDO_DIF is read, and DBNull gives 0. The
						' Integer target rounds any fraction.
						Dim FacDif As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", ANTIGUEDAD_)
						If FacDif IsNot Nothing Then
							With FacDif
								Dim drf As DataRow = .Rows(0)
								DIAS_AGUINALDO = IIf(Not IsDBNull(drf("AGUINALDO_DIF")), drf("AGUINALDO_DIF"), 0)
							End With
						End If

						.Item("30").Cap1 = DIAS_AGUINALDO
						.Item("30").Total = DIAS_AGUINALDO * mTRAB.SueldoDiario

					End If

				End If

				' The allowance is 30 daily UMA or minimums, less the EX30 already accumulated
				' this year, and never below 0. Example: daily 100 gives 3000, less 1000
				' accumulated = 2000. A Total of 2500 then gives exempt 2000 and taxable 500.
				Dim mMontoExentoAguinaldo As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
				mMontoExentoAguinaldo -= mANUALES.Item("EX30").AcumuladoAnual

				mMontoExentoAguinaldo = IIf(mMontoExentoAguinaldo < 0, 0, mMontoExentoAguinaldo)

				If .Item("30").Total > mMontoExentoAguinaldo And mMontoExentoAguinaldo > 0 Then
					.Item("EX30").Total = mMontoExentoAguinaldo
					.Item("30").Exento = mMontoExentoAguinaldo
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				Else
					If .Item("30").Total <= mMontoExentoAguinaldo And mMontoExentoAguinaldo > 0 Then
						.Item("EX30").Total = .Item("30").Total
						.Item("30").Exento = .Item("30").Total
						.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
					Else
						' Because the allowance is never negative, these three branches cover
						' every case. A zero allowance makes all of 30 taxable.
						If mMontoExentoAguinaldo = 0 Then
							.Item("EX30").Total = 0
							.Item("30").Exento = 0
							.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
						End If
					End If
				End If

			End With

		Catch ex As Exception
			MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Indemnity 32. Exento and Gravado are left to c_EXENTOS_INDEMNIZACION_, which runs later.
	''' When captured under a key other than F05, Cap1 days × SueldoDiario wins, then Cap2, then
	''' Cap3 as an amount. Otherwise the first non-zero finiquito figure is used: AntiguedadMonto,
	''' IndemnizacionMeses, IndeminizacionDias, then AntiguedadDias. If all four are zero, Cap1 and
	''' Total keep their earlier values.
	''' </summary>
	Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		Try
			Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("32")
			With mCONCEPTO
				If mCONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
					If .Cap1 <> 0 Then
						.Total = .Cap1 * mTRABAJADOR.SueldoDiario
					Else
						If mCONCEPTO.Cap2 <> 0 Then
							.Total = .Cap2
						Else
							If mCONCEPTO.Cap3 <> 0 Then
								.Total = .Cap3
							Else
								.Total = 0
							End If
						End If
					End If
				Else
					If mFINIQUITO.ClaveFiniquito <> "F05" Then
						If mFINIQUITO.AntiguedadMonto <> 0 Then
							' Cap1 is computed back as days: an amount of 9000 at SueldoDiario 300
							' gives 30.
							.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
							.Total = mFINIQUITO.AntiguedadMonto
						Else
							If mFINIQUITO.IndemnizacionMeses <> 0 Then
								' Months count as 30 days: 3 months at SueldoDiario 300 gives Cap1
								' 90 and Total 27000.
								.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
								.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
							Else
								If mFINIQUITO.IndeminizacionDias <> 0 Then
									.Cap1 = mFINIQUITO.IndeminizacionDias
									.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
								Else
									If mFINIQUITO.AntiguedadDias <> 0 Then
										.Cap1 = mFINIQUITO.AntiguedadDias
										.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
									End If
								End If
							End If
						End If
					Else

						' Under key F05, captured or not, the concept's own Cap3 is the daily rate
						' in place of SueldoDiario. Example: 20 days with Cap3 250 gives 5000.
						If mFINIQUITO.AntiguedadMonto <> 0 Then
							.Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
							.Total = mFINIQUITO.AntiguedadMonto
						Else
							If mFINIQUITO.IndemnizacionMeses <> 0 Then
								.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
								.Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
							Else
								If mFINIQUITO.IndeminizacionDias <> 0 Then
									.Cap1 = mFINIQUITO.IndeminizacionDias
									.Total = mFINIQUITO.IndeminizacionDias * .Cap3
								Else
									If mFINIQUITO.AntiguedadDias <> 0 Then
										.Cap1 = mFINIQUITO.AntiguedadDias
										.Total = mFINIQUITO.AntiguedadDias * .Cap3
									End If
								End If
							End If
						End If

					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Indemnity 32A, which is fully taxable. When captured, Cap1 is the year figure and Cap2 the
	''' Total. Otherwise AntiguedadDias / 365 is rounded up to the next whole year when its fraction
	''' is 0.49 or more, and kept with its fraction when below.
	''' </summary>
	Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		Try
			With mCONCEPTOS
				Dim mSALARIO_MIN As Double = IIf(.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				Dim mDiasFiniquito As Double
				If .Item("32A").Capturado Then
					mDiasFiniquito = .Item("32A").Cap1

					.Item("32A").Total = .Item("32A").Cap2
				Else
					mDiasFiniquito = mFINIQUITO.AntiguedadDias
					mDiasFiniquito = mDiasFiniquito / 365
					' Examples: 2010 days gives 5.507, rounded up to 6; 1900 days gives 5.205,
					' which stays 5.205.
					If mDiasFiniquito - Convert.ToDouble(Decimal.Truncate(mDiasFiniquito)) >= 0.49 Then
						mDiasFiniquito = Convert.ToDouble(Decimal.Add(Decimal.Truncate(mDiasFiniquito), Decimal.One))
					Else
						mDiasFiniquito = mFINIQUITO.AntiguedadDias / 365
					End If
				End If
				' The year figure is applied only for key F03 or a worker Antiguedad of 15 or
				' more. Both blocks write the same formula, so when both hold the second simply
				' repeats the first. If neither holds, Total keeps the captured Cap2 or its
				' earlier value.
				If mDiasFiniquito > 0 Then
					If mFINIQUITO.ClaveFiniquito = "F03" Then
						.Item("32A").Cap1 = mDiasFiniquito * (mTRABAJADOR.Antiguedad * 365)
						.Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
					End If
					If mTRABAJADOR.Antiguedad >= 15 Then
						.Item("32A").Cap1 = mDiasFiniquito * (mTRABAJADOR.Antiguedad * 365)
						.Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
					End If
				End If
				.Item("32A").Exento = 0.00
				.Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
		End Try
	End Function

	Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
															ByVal mPERIODO As CLS_PERIODO, _
															ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("32B").Capturado Then
					' Only a captured value is taken, as Cap1. Otherwise Total is left untouched,
					' and no exempt split is made here.
					.Item("32B").Total = .Item("32B").Cap1
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Seniority premium 33. The daily base is SueldoDiario, capped at twice the daily UMA or
	''' minimum wage, depending on whether AplicaUma is "SI".
	''' </summary>
	Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
		Try
			Dim ValorUMA As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

			If mCONCEPTOS.Item("33").Capturado Then
				If mCONCEPTOS.Item("33").Cap1 <> 0 Then
					' Captured days × capped base. Example: ValorUMA 100 and SueldoDiario 350 give
					' a base of 200, and Cap1 12 gives 2400.
					If mTRABAJADOR.SueldoDiario > ValorUMA * 2 Then
						mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (ValorUMA * 2)
					Else
						mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
					End If
				Else

					If mCONCEPTOS.Item("33").Cap2 <> 0 Then
						mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
					Else
						mCONCEPTOS.Item("33").Total = 0
					End If
				End If
			Else

				Dim Anios_Antiguedad As Double

				' Computed only for key F03, or by the block below when the worker's Antiguedad is
				' 15 or more. Years come from the finiquito's Antiguedad: up to the next whole
				' year at a fraction of 0.49 or more, otherwise truncated.
				If mFINIQUITO.ClaveFiniquito = "F03" Then
					Anios_Antiguedad = mFINIQUITO.Antiguedad
					If Anios_Antiguedad - Convert.ToDouble(Decimal.Truncate(Anios_Antiguedad)) >= 0.49 Then
						Anios_Antiguedad = Convert.ToDouble(Decimal.Add(Decimal.Truncate(Anios_Antiguedad), Decimal.One))
					Else
						Anios_Antiguedad = Convert.ToDouble(Decimal.Truncate(Anios_Antiguedad))

					End If
					' Cap1 keeps PrimaAntiguedad (days per year), and Total = base ×
					' PrimaAntiguedad × years. Example: 7.6 years gives 8, and at 12 days with
					' base 200 that is 19200.
					If mTRABAJADOR.SueldoDiario > ValorUMA * 2 Then
						mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
						mCONCEPTOS.Item("33").Total = (ValorUMA * 2) * mFINIQUITO.PrimaAntiguedad * Anios_Antiguedad
					Else
						mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
						mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Anios_Antiguedad
					End If
				End If


				' The same computation repeats under the seniority test. If neither test holds,
				' Total keeps its earlier value.
				If mTRABAJADOR.Antiguedad >= 15 Then
					Anios_Antiguedad = mFINIQUITO.Antiguedad
					If Anios_Antiguedad - Convert.ToDouble(Decimal.Truncate(Anios_Antiguedad)) >= 0.49 Then
						Anios_Antiguedad = Convert.ToDouble(Decimal.Add(Decimal.Truncate(Anios_Antiguedad), Decimal.One))
					Else
						Anios_Antiguedad = Convert.ToDouble(Decimal.Truncate(Anios_Antiguedad))

					End If
					If mTRABAJADOR.SueldoDiario > ValorUMA * 2 Then
						mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
						mCONCEPTOS.Item("33").Total = (ValorUMA * 2) * mFINIQUITO.PrimaAntiguedad * Anios_Antiguedad
					Else
						mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
						mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Anios_Antiguedad
					End If
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' A captured value sets Total from Cap1. Whatever Total holds then, including a value left by
	''' p_40_PremioPuntualidad, is added to PGR1 and made fully taxable.
	''' </summary>
	Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
													ByVal mPERIODO As CLS_PERIODO, _
													ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
													ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
													ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
													ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
			If mCONCEPTOS_.Item("40B").Capturado Then
				mCONCEPTOS_.Item("40B").Total = mCONCEPTOS_.Item("40B").Cap1
			End If
			mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("40B").Total
			mCONCEPTOS_.Item("40B").Exento = 0
			mCONCEPTOS_.Item("40B").Gravado = mCONCEPTOS_.Item("40B").Total - mCONCEPTOS_.Item("40B").Exento
		Catch ex As Exception
			MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
		End Try
	End Function

	Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
													ByVal mPERIODO As CLS_PERIODO, _
													ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
													ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
													ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
													ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

				' A captured value takes Cap2 if it is non-zero, otherwise Cap1. The same amount
				' is copied into 53E.
				If .Item("41A").Capturado Then
					If .Item("41A").Cap2 <> 0 Then
						.Item("41A").Total = .Item("41A").Cap2
					Else
						.Item("41A").Total = .Item("41A").Cap1
					End If

					.Item("53E").Total = .Item("41A").Total
				End If
				' The Total is added to PGR1 even when not captured, so a value left by
				' p_41_PremioAsistencia is counted.
				.Item("PGR1").Total += .Item("41A").Total
				.Item("41A").Exento = 0
				.Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
		End Try
	End Function


	Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
													ByVal mPERIODO As CLS_PERIODO, _
													ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
													ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
													ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
													ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

			' Cap1 days × SueldoDiario. The same amount overwrites 40B and makes it fully taxable.
			' Because p_40B has already added its Total to PGR1, only 41C is added to PGR1 below.
			If mCONCEPTOS_.Item("41C").Capturado Then
				mCONCEPTOS_.Item("41C").Total = mCONCEPTOS_.Item("41C").Cap1 * mTrab.SueldoDiario
				mCONCEPTOS_.Item("40B").Total = mCONCEPTOS_.Item("41C").Total
				mCONCEPTOS_.Item("40B").Exento = 0
				mCONCEPTOS_.Item("40B").Gravado = mCONCEPTOS_.Item("40B").Total - mCONCEPTOS_.Item("40B").Exento
			End If

			mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("41C").Total
			mCONCEPTOS_.Item("41C").Exento = 0
			mCONCEPTOS_.Item("41C").Gravado = mCONCEPTOS_.Item("41C").Total - mCONCEPTOS_.Item("41C").Exento

		Catch ex As Exception
			MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Worker savings fund payout 44, fully exempt. Here EX44 is assigned, and p_44A later adds to
	''' it, so this must run first. A captured value takes the first non-zero Cap. Otherwise the 54
	''' balance plus this run's 42 Total is used, so p_42_FondoAhorro must run before.
	''' </summary>
	Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
															ByVal mPERIODO As CLS_PERIODO, _
															ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
															ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		Try
			With mCONCEPTOS
				Dim mCONCEPTO As CLS_CONCEPTO = .Item("44")
				If mCONCEPTO.Capturado Then
					If mCONCEPTO.Cap1 <> 0 Then
						mCONCEPTO.Total = mCONCEPTO.Cap1
					Else
						If mCONCEPTO.Cap2 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap2
						Else
							If mCONCEPTO.Cap3 <> 0 Then
								mCONCEPTO.Total = mCONCEPTO.Cap3
							Else
								mCONCEPTO.Total = 0
							End If
						End If
					End If
					mCONCEPTO.Exento = mCONCEPTO.Total
					.Item("EX44").Total = mCONCEPTO.Exento
				Else
					' With no 54 entry, Total and Exento are not reset, and the 42 amount is added
					' onto whatever they held.
					If mSALDOS.Item("54") IsNot Nothing Then
						mCONCEPTO.Total = mSALDOS.Item("54").Saldo
						mCONCEPTO.Exento = mSALDOS.Item("54").Saldo
					End If

					mCONCEPTO.Total += .Item("42").Total
					mCONCEPTO.Exento += .Item("42").Total
					.Item("EX44").Total = mCONCEPTO.Exento
				End If
			End With

		Catch ex As Exception
			MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Company savings fund payout 44A, built the same way from the 54A balance. Its exempt part is
	''' added into EX44. Example: balances of 5000 each and a 42 Total of 200 give 44 = 5200 and 44A
	''' = 5200, so EX44 = 10400.
	''' </summary>
	Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
															ByVal mPERIODO As CLS_PERIODO, _
															ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
															ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		Try
			With mCONCEPTOS
				Dim mCONCEPTO As CLS_CONCEPTO = .Item("44A")
				If mCONCEPTO.Capturado Then
					If mCONCEPTO.Cap1 <> 0 Then
						mCONCEPTO.Total = mCONCEPTO.Cap1
					Else
						If mCONCEPTO.Cap2 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap2
						Else
							If mCONCEPTO.Cap3 <> 0 Then
								mCONCEPTO.Total = mCONCEPTO.Cap3
							Else
								mCONCEPTO.Total = 0
							End If
						End If
					End If
					mCONCEPTO.Exento = mCONCEPTO.Total
					.Item("EX44").Total += mCONCEPTO.Exento
				Else
					If mSALDOS.Item("54A") IsNot Nothing Then
						mCONCEPTO.Total = mSALDOS.Item("54A").Saldo
						mCONCEPTO.Exento = mSALDOS.Item("54A").Saldo
					End If

					mCONCEPTO.Total += .Item("42").Total
					mCONCEPTO.Exento += .Item("42").Total
					.Item("EX44").Total += mCONCEPTO.Exento
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
		End Try
	End Function

	Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
											ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
											ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Dim mTRAB As CLS_TRABAJADORc
		Try
			Dim mPER As CLS_PERIODO = mPERIODO
			mTRAB = mTRABAJADOR
			Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

			Dim SUELDO_NETO As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRAB.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)
			SUELDO_NETO += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRAB.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)

			' The month's length comes from the period start date, for example 30 for April.
			Dim DIAS_PERIODO As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
			' Days counted are DVIG + SEPD + DPEND. Storing them in an Integer rounds any
			' fractional total.
			Dim DIAS_TRABAJADOS As Integer = mCONCEPTOS_.Item("DVIG").Total
			DIAS_TRABAJADOS = DIAS_TRABAJADOS + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total

			Dim mSalarioMinimo As Double = IIf(mCONCEPTOS_.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			' The monthly exempt ceiling is 30 × the daily UMA or minimum wage.
			Dim mExentoMessalValesDesp As Double = mSalarioMinimo * 30

			Dim mDespensaMensual As Double = 0
			Dim mDespensaMensual_decimal As Double

			mCONCEPTOS_.Item("45").Total = mDespensaMensual

			' A captured value copies Cap1 into 45 and 49 and makes it fully exempt. On this path
			' 45.Gravado is not written.
			If mCONCEPTOS_.Item("45").Capturado Then
				mDespensaMensual = mCONCEPTOS_.Item("45").Cap1
				mCONCEPTOS_.Item("45").Total = mDespensaMensual
				mCONCEPTOS_.Item("49").Total = mCONCEPTOS_.Item("45").Total
				mCONCEPTOS_.Item("EX49").Total = mDespensaMensual
				mCONCEPTOS_.Item("49").Exento = mDespensaMensual
				mCONCEPTOS_.Item("49").Gravado = mCONCEPTOS_.Item("49").Total - mCONCEPTOS_.Item("49").Exento
			Else
				' For a TipoTrabajador starting with "S", ValesDespensaSc is prorated by days:
				' 1500/30 × 20 = 1000. For other workers it is SueldoDiario × days ×
				' ValesDespensaCp: 300 × 20 × 0.1 = 600.
				If Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
					mDespensaMensual_decimal = gPARAMS02.ValesDespensaSp
					mDespensaMensual = gPARAMS02.ValesDespensaSc / DIAS_PERIODO * DIAS_TRABAJADOS
				Else
					mDespensaMensual_decimal = gPARAMS02.ValesDespensaCp
					mDespensaMensual = mTRAB.SueldoDiario * DIAS_TRABAJADOS * mDespensaMensual_decimal
				End If
				mCONCEPTOS_.Item("45").Total = mDespensaMensual
				' Exempt = min(Total, ceiling). Example: a ceiling of 3000 and a Total of 1000
				' give exempt 1000 and taxable 0. The taxable part is written to both 49 and 45.
				Dim mVales As Double = IIf(mCONCEPTOS_.Item("45").Total <= mExentoMessalValesDesp, mCONCEPTOS_.Item("45").Total, mExentoMessalValesDesp)
				mCONCEPTOS_.Item("49").Total = mCONCEPTOS_.Item("45").Total
				mCONCEPTOS_.Item("EX49").Total = mVales
				mCONCEPTOS_.Item("49").Exento = mVales
				mCONCEPTOS_.Item("49").Gravado = mCONCEPTOS_.Item("49").Total - mCONCEPTOS_.Item("49").Exento
				mCONCEPTOS_.Item("45").Gravado = mCONCEPTOS_.Item("49").Total - mCONCEPTOS_.Item("49").Exento
			End If

		Catch ex As Exception
			' The message adds the worker key.
			MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRAB.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
												ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
												ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
				Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
				Dim mPER As CLS_PERIODO = mPERIODO
				' Resetting to 0 means a 45A that is not captured contributes nothing to PGR1.
				.Item("45A").Total = 0
				mTRAB.LoadKardexBasico()

				Dim DIAS_NOMINA_ACTUAL As Double
				Dim DIAS_NOMINA_ANTER As Double
				Dim TOTAL_DIAS_NOM_REAL As Double

				Dim DIAS_PERIODO As Double = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

				Dim mSalarioMinimo As Double
				Dim mExentoMessalValesDesp As Double

				' Current days = DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. The month's earlier
				' days use the same formula over AcumuladoMensual.
				DIAS_NOMINA_ACTUAL = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
				DIAS_NOMINA_ACTUAL = DIAS_NOMINA_ACTUAL - .Item("DAUS").Total + .Item("DIASO").Total

				DIAS_NOMINA_ANTER = mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("DVAC").AcumuladoMensual + mANUALES_.Item("SEPD").AcumuladoMensual + mANUALES_.Item("DPEND").AcumuladoMensual
				DIAS_NOMINA_ANTER = DIAS_NOMINA_ANTER - mANUALES_.Item("DAUS").AcumuladoMensual + mANUALES_.Item("DIASO").AcumuladoMensual
				TOTAL_DIAS_NOM_REAL = DIAS_NOMINA_ACTUAL + DIAS_NOMINA_ANTER

				mSalarioMinimo = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				mExentoMessalValesDesp = mSalarioMinimo * 30
				' The ceiling is rounded to whole pesos: 103.74 × 30 = 3112.2 gives 3112.
				mExentoMessalValesDesp = Math.Round(mExentoMessalValesDesp, 0)

				If .Item("45A").Capturado Then

					' A non-zero Cap2 is taken as the amount. Otherwise Cap1 is a 30-day monthly
					' amount prorated by the current days and capped at the ceiling. Example:
					' 3000/30 × 15 = 1500. The result is fully taxable and added to PGR1.
					If .Item("45A").Cap2 <> 0 Then
						.Item("45A").Total = .Item("45A").Cap2
					Else
						.Item("45A").Total = (.Item("45A").Cap1 / 30) * DIAS_NOMINA_ACTUAL
						If .Item("45A").Total > mExentoMessalValesDesp Then
							.Item("45A").Total = mExentoMessalValesDesp
						End If
					End If

				End If

				.Item("PGR1").Total += .Item("45A").Total
				.Item("45A").Exento = 0
				.Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
		End Try
	End Function

	Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
															ByVal mPERIODO As CLS_PERIODO, _
															ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
															ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
															ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		Try
			Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("49Y")
			Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			' Savings box payout 49Y. A captured value takes the first non-zero Cap; otherwise the
			' 64 balance is used when present. No exempt split is made here.
			If mCONCEPTO.Capturado Then
				If mCONCEPTO.Cap1 <> 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap1
				Else
					If mCONCEPTO.Cap2 <> 0 Then
						mCONCEPTO.Total = mCONCEPTO.Cap2
					Else
						If mCONCEPTO.Cap3 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap3
						Else
							mCONCEPTO.Total = 0
						End If
					End If
				End If
			Else
				If mSALDOS.Item("64") IsNot Nothing Then
					mCONCEPTO.Total = mSALDOS.Item("64").Saldo
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
		End Try
	End Function

	Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
															ByVal mPERIODO As CLS_PERIODO, _
															ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
															ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
															ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		Try
			Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("49Z")
			Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			' Only a captured value sets 49Z, from the first non-zero Cap. Otherwise Total is left
			' untouched.
			If mCONCEPTO.Capturado Then
				If mCONCEPTO.Cap1 <> 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap1
				Else
					If mCONCEPTO.Cap2 <> 0 Then
						mCONCEPTO.Total = mCONCEPTO.Cap2
					Else
						If mCONCEPTO.Cap3 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap3
						Else
							mCONCEPTO.Total = 0
						End If
					End If
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
		End Try
	End Function

	Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
															ByVal mPERIODO As CLS_PERIODO, _
															ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
															ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
															ByVal AplicaPagoSubs As Boolean)
		Try

			' Income tax for the settlement is delegated to CalculaISRFiniquitoIncisoC, passing
			' the finiquito's AplicaPagoSubs flag. It runs after PGR1 and the exempt totals are
			' set.
			Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, _
											mPERIODO, _
											mCONCEPTOS, _
											mANUALES, AplicaPagoSubs)

		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
		End Try
	End Function


	Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' A captured value takes Cap1. Otherwise deduction 53 mirrors perception 45, with
				' negatives clamped to 0, so it must run after p_45_ValesDespensa_FIN.
				If .Item("53").Capturado Then
					.Item("53").Total = .Item("53").Cap1
				Else
					If .Item("45").Total < 0 Then
						.Item("53").Total = 0
					Else
						.Item("53").Total = .Item("45").Total
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
		End Try
	End Function


	Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
													ByVal mPERIODO As CLS_PERIODO, _
													ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
													ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
													ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		Try
			Dim mPARTICIPACION_ANUAL As Double = mANUALES.Item("54B").AcumuladoAnual
			With mCONCEPTOS
				Dim mCONCEPTO As CLS_CONCEPTO = .Item("54B")
				' A captured value takes the first non-zero Cap. Otherwise the amount is the 54
				' balance plus the 54A balance plus twice this run's 42 Total, less the year's
				' accumulated 54B. Example: 5000 + 5000 + 2 × 200 − 1000 = 9400.
				If mCONCEPTO.Capturado Then
					If mCONCEPTO.Cap1 <> 0 Then
						mCONCEPTO.Total = mCONCEPTO.Cap1
					Else
						If mCONCEPTO.Cap2 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap2
						Else
							If mCONCEPTO.Cap3 <> 0 Then
								mCONCEPTO.Total = mCONCEPTO.Cap3
							Else
								mCONCEPTO.Total = 0
							End If
						End If
					End If
				Else
					If mSALDOS.Item("54") IsNot Nothing Then
						mCONCEPTO.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + .Item("42").Total * 2 - mPARTICIPACION_ANUAL
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
		End Try
	End Function


	Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim mPer As CLS_PERIODO = mPERIODO
				Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
				Dim mMoAnUales As CLS_COLLECTION_CONCEPTOS = mANUALES

				Dim ValorUma As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

				' The reset leaves 58 at 0 for workers whose DVIG is 0 or who match none of the
				' branches below.
				.Item("58").Total = 0
				If .Item("58").Capturado Then
					.Item("58").Total = .Item("58").Cap1
				Else


					If .Item("DVIG").Total <> 0 Then

						' VB gives And higher precedence than Or. The test is therefore
						' (CategoriaFactor "S", a non-zero CuotaSindicalMonto and a company
						' outside 001, 002, 003, 004, 006, 012, 009) or (company 005 with a
						' sucursal other than 005). The second part grants the flat amount
						' whatever the CategoriaFactor.
						If mTrab.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
							mTrab.ClaveCompania.Trim <> "001" And mTrab.ClaveCompania.Trim <> "002" And mTrab.ClaveCompania.Trim <> "003" And _
							mTrab.ClaveCompania.Trim <> "004" And mTrab.ClaveCompania.Trim <> "006" And _
							mTrab.ClaveCompania.Trim <> "012" And mTrab.ClaveCompania.Trim <> "009" Or _
							mTrab.ClaveCompania.Trim = "005" And mTrab.ClaveSucursal.Trim <> "005" Then
							.Item("58").Total = gPARAMS02.CuotaSindicalMonto
						Else
							' Other "S" workers: company 003 pays 3% of SueldoDiario per DNOM day,
							' so 300 × 0.03 × 15 = 135. Company 009 with DNOM above 0 pays twice
							' CuotaSindicalMonto less the month's accumulated 58.
							If mTrab.CategoriaFactor.Trim = "S" Then
								If mTrab.ClaveCompania.Trim = "003" Then
									.Item("58").Total = mTrab.SueldoDiario * 0.03 * .Item("DNOM").Total
								End If
								If mTrab.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
									.Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALES.Item("58").AcumuladoMensual
								End If
							End If
						End If
					End If

				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
		End Try
	End Function

	Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
				Dim mAnu As CLS_COLLECTION_CONCEPTOS = mANUALES
				Dim mPer As CLS_PERIODO = mPERIODO
				' Applies only to companies 009 and 012, CategoriaFactor "S", and at least one
				' DNOM day. A captured value takes Cap1.
				If mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012" Then
					If mTrab.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
						If .Item("58A").Capturado Then
							.Item("58A").Total = .Item("58A").Cap1
						Else
							' Tops the month up to 69.0: 40 already accumulated gives 29. At or
							' above 69 the Total is left untouched.
							If mAnu.Item("58A").AcumuladoMensual < 69.0 Then
								.Item("58A").Total = 69.0 - mAnu.Item("58A").AcumuladoMensual
							End If
						End If
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
		End Try
	End Function

	Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
				Dim mAnu As CLS_COLLECTION_CONCEPTOS = mANUALES
				Dim mPer As CLS_PERIODO = mPERIODO
				If mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012" Then
					If mTrab.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
						If .Item("58B").Capturado Then
							.Item("58B").Total = .Item("58B").Cap1
						Else
							' Same rule as 58A with a monthly limit of 5.0: 3 already accumulated
							' gives 2.
							If mAnu.Item("58B").AcumuladoMensual < 5.0 Then
								.Item("58B").Total = 5.0 - mAnu.Item("58B").AcumuladoMensual
							End If
						End If
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
		End Try
	End Function

	Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
			Dim mPer As CLS_PERIODO = mPERIODO
			With mCONCEPTOS
				' Charged only when credit 56 has a non-zero Total, so d_56_CreditoInfonavit must
				' run first. A captured value takes the first non-zero Cap, and when all are zero
				' it falls back to Cap1, which is 0.
				If .Item("56").Total <> 0 Then
					If .Item("66").Capturado Then
						If .Item("66").Cap1 <> 0 Then
							.Item("66").Total = .Item("66").Cap1
						Else
							If .Item("66").Cap2 <> 0 Then
								.Item("66").Total = .Item("66").Cap2
							Else
								If .Item("66").Cap3 <> 0 Then
									.Item("66").Total = .Item("66").Cap3
								Else
									.Item("66").Total = .Item("66").Cap1
								End If
							End If
						End If
					Else
						' Charges what is missing to reach PolizaSeguroInfonavit over the
						' bimester: a policy of 15 with 10 accumulated gives 5. At or above the
						' policy it gives 0.
						If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
							.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
						Else
							.Item("66").Total = 0
						End If
					End If
				Else
					.Item("66").Total = 0
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
		End Try
	End Function

	Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										ByVal mPERIODO As CLS_PERIODO, _
										ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
			Dim mPER As CLS_PERIODO = mPERIODO
			' Only a captured value sets 99. Otherwise Total is left untouched.
			If mCONCEPTOS.Item("99").Capturado Then
				mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
			End If
		Catch ex As Exception
			MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
		End Try
	End Function

	Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
															ByVal mPERIODO As CLS_PERIODO, _
															ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Dim mTRAB As CLS_TRABAJADORc
		Dim mPER As CLS_PERIODO
		Dim tDiasTrab As Integer = 0
		Dim tIncapacidadEG As Integer = 0
		Try
			mTRAB = mTRABAJADOR
			With mCONCEPTOS
				mPER = mPERIODO

				tDiasTrab = 0
				tIncapacidadEG = 0

				' Counts incapacity days of type 'I', one per row, in the chosen window. A
				' captured value takes Cap1 instead.
				If .Item("DINCAP").Capturado Then
					.Item("DINCAP").Total = .Item("DINCAP").Cap1
				Else

					Dim mFechaInicio As DateTime
					Dim mFechaFin As DateTime

					' TipoCorteIncapacidades "A" selects the period's cut dates; any other value
					' selects the period's own dates.
					If gPARAMS02.TipoCorteIncapacidades = "A" Then
						mFechaInicio = mPER.FechaCorteInicial
						mFechaFin = mPER.FechaCorteFinal
					Else
						mFechaInicio = mPER.FechaInicial
						mFechaFin = mPER.FechaFinal
					End If

					' If the worker's last movement falls inside the window, counting starts
					' there, so days before it are not counted.
					If mTRAB.FechaUltimoMov >= mFechaInicio And mTRAB.FechaUltimoMov <= mFechaFin Then
						mFechaInicio = mTRAB.FechaUltimoMov
					End If

					'**********************************************************
					'NUEVO PROCESO PARA DETECCION DE AUSENTISMOS
					'**********************************************************

					Dim dtAUSENTISMOS As DataTable = mTRAB.GetAusentismos

					If dtAUSENTISMOS IsNot Nothing Then
						Dim strAUSENTISMOS As String = "(fecha_ausentismo>=#" & Format(mFechaInicio, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" & Format(mFechaFin, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('I'))"
						Dim rowsAUSENTISMOS() As DataRow = dtAUSENTISMOS.Select(strAUSENTISMOS)
						tIncapacidadEG = rowsAUSENTISMOS.Length
					End If
					.Item("DINCAP").Total = tIncapacidadEG

				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
		End Try
	End Function

	Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
															ByVal mPERIODO As CLS_PERIODO, _
															ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
			With mCONCEPTOS
				Dim mPER As CLS_PERIODO = mPERIODO
				Dim Dias_F As Integer = 0
				' A captured value takes Cap1. With PagoVigencia other than "NO", DIASF is left
				' untouched.
				If .Item("DIASF").Capturado Then
					.Item("DIASF").Total = .Item("DIASF").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then
						Dim mFechaInicio As DateTime
						Dim mFechaFin As DateTime

						If gPARAMS02.TipoCorteAusentismo = "A" Then
							mFechaInicio = mPER.FechaCorteInicial
							mFechaFin = mPER.FechaCorteFinal
						Else
							mFechaInicio = mPER.FechaInicial
							mFechaFin = mPER.FechaFinal
						End If

						If mTRAB.FechaUltimoMov >= mFechaInicio And mTRAB.FechaUltimoMov <= mFechaFin Then
							mFechaInicio = mTRAB.FechaUltimoMov
						End If

						' The count is the number of gdtFALTAS rows whose cve146 equals the worker
						' key, with quotes doubled for the filter.
						Dim mFILTRO As String = "(cve146='" & mTRAB.Clave.Trim.Replace("'", "''") & "')"
						Dim mROWS() As DataRow = gdtFALTAS.Select(mFILTRO)
						Dias_F = mROWS.Length
						' For ClaveTipoNomina "1" the count is capped at 6: 8 rows give 6.
						If mTRAB.ClaveTipoNomina.Trim = "1" And Dias_F > 6 Then
							Dias_F = 6
						End If

						.Item("DIASF").Cap1 = Dias_F
						.Item("DIASF").Total = Dias_F
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
		End Try
	End Function

	Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
															ByVal mPERIODO As CLS_PERIODO, _
															ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
															ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
															ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
															ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Dim mTRAB As CLS_TRABAJADORc
		Dim mPER As CLS_PERIODO
		Dim Dias_Tra As Integer = 0
		Try
			mTRAB = mTRABAJADOR
			mPER = mPERIODO
			With mCONCEPTOS
				' A non-zero Cap1 is taken as the day count even when Capturado is not set.
				If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
					.Item("DVIG").Total = .Item("DVIG").Cap1
				Else
					' Otherwise DiasTrabajados − DVAC. With PagoConfianza on, a TipoTrabajador
					' other than SA and a month-end period, a period of at least 15 days with more
					' than 15 worked days is capped at 15 − DVAC. Example: 16 worked and DVAC 3
					' give 12.
					If gPARAMS02.PagoConfianza Then
						If mTRAB.TipoTrabajador.Trim <> "SA" And mPER.IsMesFin Then
							If mPER.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
								.Item("DVIG").Total = 15 - .Item("DVAC").Total
							Else
								.Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
							End If
						Else
							.Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
						End If
					Else
						.Item("DVIG").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
					End If
				End If
				' A negative result, for example when DVAC exceeds the worked days, is clamped to
				' 0.
				If .Item("DVIG").Total < 0 Then
					.Item("DVIG").Total = 0
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
												ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
												ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mTRAB As CLS_TRABAJADORc
		Dim mPER As CLS_PERIODO
		Dim mAUSENTISMOS As DataTable
		Dim mROWS() As DataRow
		Dim mFILTRO As String
		Dim Dias_Aus As Integer
		Try
			mTRAB = mTRABAJADOR
			With mCONCEPTOS
				mPER = mPERIODO

				' Mes and Ano step back one month from the cut end date; January wraps to December
				' of the previous year.
				Dim Mes As Integer = CInt(mPER.FechaCorteFinal.Month.ToString()) - 1
				Dim Ano As Integer = CInt(mPER.FechaCorteFinal.Year.ToString())

				If Mes <= 0 Then
					Mes = 12
					Ano -= 1
				End If

				Dim fDec As Date = CDate("23/" & Mes & "/" & Ano)
				Dim fCorte As Date = CDate("22/" & mPER.FechaCorteFinal.Month.ToString() & "/" & mPER.FechaCorteFinal.Year.ToString())

				mAUSENTISMOS = mTRAB.GetAusentismos
				If mAUSENTISMOS IsNot Nothing Then
					' Absences of types F, I, O, P, R, S and PE between the cut dates count one
					' day per row. Dias_Aus starts at 0 when no table is returned.
					mFILTRO = "(fecha_ausentismo>=#" & Format(mPER.FechaCorteInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" & Format(mPER.FechaCorteFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
					mROWS = mAUSENTISMOS.Select(mFILTRO)
					Dias_Aus = mROWS.Length
				End If
				.Item("DAUS").Total = 0
				.Item("DAUS").Total = Dias_Aus
				' The count is subtracted from DVIG and clamped at 0: DVIG 15 with 2 absences
				' gives 13.
				.Item("DVIG").Total -= .Item("DAUS").Total

				If .Item("DVIG").Total < 0 Then
					.Item("DVIG").Total = 0
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
		End Try
	End Function

	Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
													ByVal mPERIODO As CLS_PERIODO, _
													ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' The net pay is rounded to whole pesos (halves to even). The difference goes to
				' REDO and is added to DEDU, so PERC − DEDU still equals TOTA. Example: 1234.56
				' becomes 1235 with REDO −0.44.
				.Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
				Dim mEntero As Double = Math.Round(.Item("TOTA").Total, 0)
				Dim mRedondeo As Double = (.Item("TOTA").Total - mEntero)
				mRedondeo = Math.Round(mRedondeo, 2)
				.Item("REDO").Total = mRedondeo
				.Item("TOTA").Total = mEntero
				.Item("DEDU").Total += .Item("REDO").Total
			End With
		Catch ex As Exception
			MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
		End Try
	End Function

	Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
														ByVal mPERIODO As CLS_PERIODO, _
														ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			' Delegates the exempt split of the indemnity concepts to EXENTOS_INDEMNIZACION_G_. It
			' is called after 32, 32A and 33 have their Totals.
			EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, _
									 mPERIODO, _
									 mCONCEPTOS)
		Catch ex As Exception
			MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Runs the whole settlement in order, because each step reads Totals set by earlier ones. An
	''' exception that reaches this Try skips every later step. The "F" argument passed to the
	''' shared steps marks a settlement run.
	''' </summary>
	Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
											   ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
		Try

			'#### calculo de faltas e incapacidades ######
			c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' Absence, incapacity and permission days come first, because DVIG, DNOM and the
			' salary-based perceptions below read them.
			c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			'#### calculo de faltas e incapacidades ######

			'################################################################
			'NUEVOS PROCESOS COMPLEMENTARIOS DE DIAS
			'################################################################
			c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			'################################################################


			'#### calculo de vacaciones ########
			c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			'#### calculo de vacaciones ########

			'#### calculo de Dias trabajados ######
			c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			'#### calculo de Dias trabajados ######

			If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
				' The seventh day is computed only for SEMANAL periods whose TipoNomina is not
				' "6".
				c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			End If

			'#### calculo de percepciones ########
			Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
			Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
			Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			' Overtime runs before 19 and 20A, which also add to PGR1. The order of these
			' additions does not change the sum.
			Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
			Call p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
			Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			Call p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			Call p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			' 20A must precede 21, because it can fill 21.Cap1 and set its Capturado flag.
			Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
			Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

			Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
			Call p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

			Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
			Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

			' Indemnity exemptions are computed after 32, 32A and 33 have settled their Totals.
			Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			' 40B runs after 40, and 41C runs after both because it overwrites 40B's Total.
			Call p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			Call p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
			Call p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' The savings fund payouts follow p_42_FondoAhorro, and 44 must come before 44A
			' because 44 assigns EX44 and 44A adds to it.
			Call p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			Call p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
			' 45 runs here so that deduction 53 can mirror its Total later.
			Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

			Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
			Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

			Call fnAplicaPercepciones(mTRABAJADOR, _
									  mPERIODO, _
									  mCONCEPTOS, _
									  mANUALES, _
									  mSALDOS, _
									  mHORAsEXTRAS, "F")


			Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' PERC is computed once here for the exempt and taxable steps that follow, and again
			' after the deductions.
			Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			'#### calculo de percepciones ########
			'#### calculo de exentos y gravados de nominas manual y  percepciones ########
			Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' The taxable total is computed before the deductions, since the income tax step uses
			' it.
			Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			'#### calculo de exentos y gravados de nominas manual y  percepciones ########

			'#### calculo de deducciones ########
			Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, _
											mPERIODO, _
											mCONCEPTOS, _
											mANUALES, _
											mSALDOS, _
											mHORAsEXTRAS, LiqPrestamos, "F")

			' Income tax follows the other saldo-based deductions and uses the finiquito's
			' AplicaPagoSubs.
			Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, _
											   mPERIODO, _
											   mCONCEPTOS, _
												mANUALES, _
											   mFINIQUITO.AplicaPagoSubs)

			Call d_51x_REGLAMENTO_86_(mTRABAJADOR, _
									  mPERIODO, _
									  mCONCEPTOS)

			Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, _
									  mPERIODO, _
									  mCONCEPTOS, _
									  mSALDOS)

			Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
			Call d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
			Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' Credit 56 and insurance 66 run only when DVIG is positive. Insurance 66 also
			' requires 56 to be non-zero.
			If mCONCEPTOS.Item("DVIG").Total > 0 Then
				Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
			End If
			Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			Call d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			Call d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			If mCONCEPTOS.Item("DVIG").Total > 0 Then
				Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
			End If
			Call d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			'#### calculo de provisiones ########

			Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' Provisions are computed after all deductions.
			Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

			'#### calculo de provisiones ########

			'#### calculo de total percepciones y total de deducciones ########
			Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			' The totals are rebuilt after deductions and provisions, and the net step follows
			' them.
			Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			'#### calculo al neto a pagar ########
			Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
			Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

		Catch ex As Exception
			' Only exceptions that a step does not catch itself reach this handler.
			MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
		End Try
	End Sub

End Class
