' Computes individual payroll concepts for one worker in one period. Each entry point reads the
' captured inputs of a concept in the shared concept collection (Capturado, Cap1, Cap2, Cap3),
' derives its Total, often from the worker's SueldoDiario, and splits it into Exento and Gravado.
' The exempt caps use either the UMA daily value or SalarioMinimoDf from gPARAMS02, chosen by a
' per-concept flag. Several methods add into shared accumulator entries such as "PGR1", "EXEN" and
' "EX10" with +=, so running one twice for the same worker counts it twice. p_10C reads the Exento
' of "10", "17" and "18", so its cap check only sees what has already been computed for those.
' Errors are shown in a message box and not raised to the caller.
Imports LORVAVEX.ESPIRIT.MOD
Imports LORVAVEX.ESPIRIT.MOD_SERVICIOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DATOSGENERALES.ISPTController
Imports LORVAVEX.ESPIRIT.MOD_CALCULO

Partial Public Class CLS_IXNOMEX_CV
	Implements I_FORMULARIO


#Region " PROCEDIMIENTOS "

	''' <summary>
	''' Returns a five-slot array: (0) total paid at double daily salary, (1) exempt amount for this
	''' call, (2) taxable amount, (3) running exempt total including AcumEx. The exempt ceiling is 5
	''' × the base × nExentos. Example: SueldoDiario 500, Dias 2, base 100, nExentos 2 gives total
	''' 2000 and ceiling 1000. Half is 1000 ≤ 1000, so 1000 is exempt and 1000 taxable. With AcumEx
	''' 300, the running total 1300 exceeds 1000, so slot 1 drops to 700 and slot 3 is pinned at
	''' 1000.
	''' </summary>
	Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR
			Dim PR As CLS_PERIODO = mPERIODO
			Dim Exento As Double
			Dim ImpExento As Double
			' Indexes 0 to 4. When Dias ≤ 0 the array comes back all zeros. If an exception is
			' caught, the function result is never assigned and the caller gets Nothing.
			Dim ImporteAux As Double() = New Double(4) {}

			If Dias > 0 Then
				Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				ImpExento = Exento * 5 * nExentos
				ImporteAux(0) = (TR.SueldoDiario * 2) * Dias
				' A worker earning no more than the base has the whole amount exempt, with nothing
				' taxable.
				If TR.SueldoDiario <= Exento Then
					ImporteAux(1) = ImporteAux(0)
					ImporteAux(3) = ImporteAux(0)
				Else
					If ImporteAux(0) / 2 <= ImpExento Then
						ImporteAux(1) = ImporteAux(0) / 2
						ImporteAux(2) = ImporteAux(0) / 2
						ImporteAux(3) = ImporteAux(0) / 2
					Else
						ImporteAux(1) = ImpExento
						ImporteAux(2) = ImporteAux(0) - ImpExento
						ImporteAux(3) = ImpExento
					End If
				End If
				' Clamps this call's exempt share so earlier calls (AcumEx) plus this one never
				' exceed the ceiling. The share is floored at zero once AcumEx alone already
				' passes it.
				If AcumEx + ImporteAux(3) > ImpExento Then
					ImporteAux(1) = ImpExento - AcumEx
					If ImporteAux(1) < 0 Then ImporteAux(1) = 0
					ImporteAux(3) = ImpExento
				Else
					ImporteAux(3) = AcumEx + ImporteAux(3)
				End If
			End If
			SUB_DESCANSO_ = ImporteAux
		Catch ex As Exception
			MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same split as SUB_DESCANSO_, except the nExentos argument is ignored and replaced by Dias
	''' rounded up to a whole number.
	''' </summary>
	Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR
			Dim PR As CLS_PERIODO = mPERIODO
			Dim Exento As Double
			Dim ImpExento As Double
			Dim ImporteAux As Double() = New Double(4) {}

			If Dias > 0 Then
				Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
				' Any fractional day counts as a full one. Dias 2.5 gives nExentos 3, so with a
				' base of 100 the ceiling becomes 1500.
				nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, (Decimal.Truncate(Dias) + 1), Decimal.Truncate(Dias))
				ImpExento = Exento * 5 * nExentos
				ImporteAux(0) = (TR.SueldoDiario * 2) * Dias
				If TR.SueldoDiario <= Exento Then
					ImporteAux(1) = ImporteAux(0)
					ImporteAux(3) = ImporteAux(0)
				Else
					If ImporteAux(0) / 2 <= ImpExento Then
						ImporteAux(1) = ImporteAux(0) / 2
						ImporteAux(2) = ImporteAux(0) / 2
						ImporteAux(3) = ImporteAux(0) / 2
					Else
						ImporteAux(1) = ImpExento
						ImporteAux(2) = ImporteAux(0) - ImpExento
						ImporteAux(3) = ImpExento
					End If
				End If
				If AcumEx + ImporteAux(3) > ImpExento Then
					ImporteAux(1) = ImpExento - AcumEx
					If ImporteAux(1) < 0 Then ImporteAux(1) = 0
					ImporteAux(3) = ImpExento
				Else
					ImporteAux(3) = AcumEx + ImporteAux(3)
				End If
			End If
			SUB_FESTIVO_ = ImporteAux
		Catch ex As Exception
			MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
		End Try
	End Function

#End Region

#Region " CONCEPTOS "

	''' <summary>
	''' The captured Cap1 replaces Total only when Capturado is set. Otherwise any Total already in
	''' the entry is kept. The whole amount is taxable and is added to PGR1.
	''' </summary>
	Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc _
															, ByVal mPERIODO As CLS_PERIODO _
															, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
															, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
															, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
															, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			With mCONCEPTOS
				If .Item("10A").Capturado Then
					.Item("10A").Total = .Item("10A").Cap1
				End If

				.Item("PGR1").Total += .Item("10A").Total

				.Item("10A").Exento = 0
				.Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
			End With
		Catch ex As Exception

			MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Total is Cap1 × (SueldoDiario / 7) × 2. With SueldoDiario 700 and Cap1 3, that is 3 × 100 ×
	''' 2 = 600. Nothing happens when the concept is not captured, and the result is not added to
	''' PGR1.
	''' </summary>
	Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
																													, ByVal mPERIODO As CLS_PERIODO _
																													, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
																													, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			Dim PR As CLS_PERIODO = mPERIODO
			Dim TR As CLS_TRABAJADORc
			Dim TOPE_EX As Double
			Dim TOPE_TOTAL As Double
			
			With mCONCEPTOS
				TR = mTRABAJADOR
				If .Item("10C").Capturado Then
					.Item("10C").Total = (.Item("10C").Cap1 * (TR.SueldoDiario / 7)) * 2

					.Item("10C").Exento = 0
					.Item("10C").Gravado = 0

					TOPE_EX = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
					' Ceiling of five base units. With a base of 100 the ceiling is 500, so a
					' Total of 600 has half (300) under it and splits 300 exempt and 300 taxable.
					TOPE_TOTAL = TOPE_EX * 5
					If .Item("10C").Total <> 0 Then
						If TR.SueldoDiario <= TOPE_EX Then
							.Item("10C").Exento = .Item("10C").Total
							.Item("10C").Gravado = 0
						Else


							If .Item("10C").Total / 2 <= TOPE_TOTAL Then
								.Item("10C").Exento = .Item("10C").Total / 2
								.Item("10C").Gravado = .Item("10C").Total / 2
							Else
								.Item("10C").Exento = TOPE_TOTAL
								.Item("10C").Gravado = .Item("10C").Total - TOPE_TOTAL
							End If

							' If concepts 10, 17 and 18 together already exceed the ceiling, this
							' concept gets no exemption and is fully taxable. Their Exento values
							' must be set before this runs for the check to see them.
							Dim SUMEX As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
							If SUMEX > TOPE_TOTAL Then
								.Item("10C").Exento = 0
								.Item("10C").Gravado = .Item("10C").Total
							End If
						End If
						' Only the exempt part is accumulated here. When Total is zero, Exento and
						' Gravado stay at the zeros set above.
						.Item("EX10").Total += .Item("10C").Exento
						.Item("EXEN").Total += .Item("10C").Exento
					End If
				End If

			End With
		Catch ex As Exception
			MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Captured Cap1 becomes Total, fully taxable, and is added to PGR1. Without capture, any
	''' existing Total is kept and still added.
	''' </summary>
	Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR

			With mCONCEPTOS
				If .Item("12").Capturado Then
					.Item("12").Total = .Item("12").Cap1
				End If

				.Item("PGR1").Total += .Item("12").Total

				.Item("12").Exento = 0
				.Item("12").Gravado = .Item("12").Total - .Item("12").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Total starts at zero and is filled only for company keys 001 to 005. For other companies
	''' Total stays zero and Exento and Gravado are left as they were.
	''' </summary>
	Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
																, ByVal mPERIODO As CLS_PERIODO _
																, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
																, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
																, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
																, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim PR As CLS_PERIODO = mPERIODO
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR
			Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim mVIVIENDA As Double = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			Dim nDiasPeriodo As Integer = PR.Dias
			Dim sueldoEjecutivoMensual As Double
			Dim ESINGRESOFONDOAHORRO As Boolean = False
			Dim ddd As Double
			Dim DVIG_TOT As Double
			Dim DESCUENTO_FONDO As Double = 0
			Dim DAUS As Double = 0
			Dim PORCENTAJE_COMP_EJ As Double


			sueldoEjecutivoMensual = 0.0


			With CONC
				.Item("13").Total = sueldoEjecutivoMensual
				If TR.ClaveCompania.Trim = "001" Or
				 TR.ClaveCompania.Trim = "002" Or
				 TR.ClaveCompania.Trim = "003" Or
				 TR.ClaveCompania.Trim = "004" Or
				 TR.ClaveCompania.Trim = "005" Then
					' A non-zero captured Cap1 is used directly. A captured Cap1 of zero with Cap3
					' = 1, or no capture at all, falls through to the calculated amount. Any other
					' captured case leaves zero.
					If mCONCEPTOS.Item("13").Capturado Then
						If mCONCEPTOS.Item("13").Cap1 <> 0 Then
							mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
							sueldoEjecutivoMensual = mCONCEPTOS.Item("13").Total
						Else
							'CALCULO POR PARTE
							If mCONCEPTOS.Item("13").Cap3 = 1 Then
								ESINGRESOFONDOAHORRO = True
							Else
								sueldoEjecutivoMensual = 0
								mCONCEPTOS.Item("13").Total = sueldoEjecutivoMensual
							End If

						End If
					Else
						ESINGRESOFONDOAHORRO = True
					End If

					If ESINGRESOFONDOAHORRO Then
						Dim Select_DSD() As DataRow
						Dim APLICA_COMP As Boolean = False

						' Doubling single quotes keeps a worker key containing an apostrophe from
						' breaking the DataTable filter expression.
						Select_DSD = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TR.Clave.Trim().Replace("'", "''") & "'")
						If Select_DSD.Length > 0 Then
							' A DBNull flag, or no matching row, means no calculated amount.
							APLICA_COMP = IIf(Not IsDBNull(Select_DSD(0).Item("COMP_EJECUTIVA")), Select_DSD(0).Item("COMP_EJECUTIVA"), False)
						End If
						If APLICA_COMP Then
							' An exit here leaves Total at zero but skips the Exento and Gravado
							' assignment at the end.
							If InStr(gPARAMS02.NoPagaFondoDepto, TR.ClaveDepartamento.Trim) <> 0 Then Exit Function
							If InStr(gPARAMS02.NoPagaFondoPuesto, TR.ClavePuesto.Trim) <> 0 Then Exit Function

							DVIG_TOT = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
							DESCUENTO_FONDO = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
							DAUS = .Item("DAUS").Total
							Dim MONTO_PGO As Double

							'PR = PERIODO, DE LARGO DEL PERIODO DEPENDE EL CÁLCULO. EXISTE POSIBILIDAD DE QUE HAYA PERIODOS DE DISTINTA MASA, POR EJEMPLO UNO DE 15 DÍAS Y OTRO DE 30 DÍAS. EL CONCEPTO IMPACTA EN DICHO CASO.
							ddd = .Item("DVIG").Total + DESCUENTO_FONDO - DAUS

							ddd = ddd + .Item("DIASO").Total
							If ddd <= 0 Then ddd = 0

							PORCENTAJE_COMP_EJ = 0.13

							' Ceiling is 10 base units × 13% per day; the ×30 and /30 cancel.
							' Example: base 100, 15 days gives 1950. With SueldoDiario 1500, 1500
							' × 0.13 × 15 = 2925, which is capped to 1950.
							MONTO_PGO = (((mVIVIENDA * 10) * 30) * 0.13 / 30) * ddd
							sueldoEjecutivoMensual = (TR.SueldoDiario * 0.13) * ddd

							If sueldoEjecutivoMensual > MONTO_PGO Then
								sueldoEjecutivoMensual = MONTO_PGO
							End If

							' The amount is also kept in Cap2 so a later calculation can read this
							' proportional part.
							.Item("13").Cap2 = sueldoEjecutivoMensual 'CAPTURAR PARTE PROPORCIONAL PARA VALIDAR TOPE NAVIDAD
							.Item("13").Total = sueldoEjecutivoMensual
						End If
					End If

					' The whole amount is taxable, and this concept is not added to PGR1.
					.Item("13").Exento = 0
					.Item("13").Gravado = sueldoEjecutivoMensual
				End If
			End With


		Catch ex As Exception
			MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Same pattern as concept 12. Captured Cap1 becomes Total, fully taxable, and is added to
	''' PGR1.
	''' </summary>
	Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR

			With mCONCEPTOS
				If .Item("13A").Capturado Then
					.Item("13A").Total = .Item("13A").Cap1
				End If

				.Item("PGR1").Total += .Item("13A").Total

				.Item("13A").Exento = 0
				.Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
		End Try
	End Function

	Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR

			With mCONCEPTOS
				' Gated on a non-zero Cap1 rather than on Capturado. A zero Cap1 keeps any
				' existing Total, which is still added to PGR1.
				If .Item("14").Cap1 <> 0 Then
					.Item("14").Total = .Item("14").Cap1
				End If

				.Item("PGR1").Total += .Item("14").Total

				.Item("14").Exento = 0
				.Item("14").Gravado = .Item("14").Total - .Item("14").Exento
			End With


		Catch ex As Exception
			MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Total is Cap1 × double daily salary plus Cap2. Example: SueldoDiario 400 and Cap1 1.5 give
	''' 1200, then Cap2 is added. Both branches give zero when Cap1 is zero, so capture status does
	''' not change the result.
	''' </summary>
	Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("15").Capturado Then
					If .Item("15").Cap1 <> 0 Then
						.Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
					Else
						.Item("15").Total = 0
					End If
				Else
					.Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
				End If
				.Item("15").Total += .Item("15").Cap2

				.Item("PGR1").Total += .Item("15").Total

				.Item("15").Exento = 0
				.Item("15").Gravado = .Item("15").Total - .Item("15").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Captured days (Cap1) are paid at SueldoDiario. When Cap1 is zero, the fixed amount in Cap2
	''' is used instead. The whole Total is exempt and is not added to PGR1.
	''' </summary>
	Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR

			With mCONCEPTOS
				If .Item("16").Capturado Then
					If .Item("16").Cap1 <> 0 Then
						.Item("16").Total = .Item("16").Cap1 * TR.SueldoDiario
					Else
						.Item("16").Total = .Item("16").Cap2
					End If
				End If

				.Item("16").Exento = .Item("16").Total
				.Item("16").Gravado = 0
			End With

		Catch ex As Exception
			MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Captured Cap1 replaces Total, and Cap2 is then always added on top. The result is fully
	''' taxable and goes into PGR1.
	''' </summary>
	Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR

			With mCONCEPTOS
				If .Item("16A").Capturado Then
					.Item("16A").Total = .Item("16A").Cap1
				End If

				.Item("16A").Total += .Item("16A").Cap2

				.Item("PGR1").Total += .Item("16A").Total

				.Item("16A").Exento = 0
				.Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Same as 16A. Captured Cap1 plus Cap2, fully taxable, added to PGR1.
	''' </summary>
	Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR

			With mCONCEPTOS
				If .Item("16B").Capturado Then
					.Item("16B").Total = .Item("16B").Cap1
				End If

				.Item("16B").Total += .Item("16B").Cap2

				.Item("PGR1").Total += .Item("16B").Total

				.Item("16B").Exento = 0
				.Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same as 16A. Captured Cap1 plus Cap2, fully taxable, added to PGR1.
	''' </summary>
	Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR

			With mCONCEPTOS
				If .Item("17B").Capturado Then
					.Item("17B").Total = .Item("17B").Cap1
				End If

				.Item("17B").Total += .Item("17B").Cap2

				.Item("PGR1").Total += .Item("17B").Total

				.Item("17B").Exento = 0
				.Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Total is always recomputed as Cap1 × double daily salary + Cap2, whatever Capturado says.
	''' The full Total, exempt part included, is added to PGR1.
	''' </summary>
	Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR
			Dim PR As CLS_PERIODO = mPERIODO
			Dim mVIVIENDA As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

			With mCONCEPTOS
				.Item("17").Total = ((.Item("17").Cap1 * TR.SueldoDiario * 2) + .Item("17").Cap2)



				.Item("PGR1").Total += .Item("17").Total

				.Item("17").Exento = 0
				' Fewer than two days caps the exemption at 5 base units; two or more days cap it
				' at 10. Example: SueldoDiario 300, base 100, Cap1 1 gives Total 600, half 300
				' under 500, so 300 is exempt. Cap1 3 gives 1800, half 900 under 1000, so 900 is
				' exempt.
				If .Item("17").Cap1 < 2 Then

					If ((.Item("17").Total) / 2) > (mVIVIENDA * 5) Then
						.Item("17").Exento = (mVIVIENDA * 5)
					Else    'SI ES UN DÍA PROPORCIONAL
						.Item("17").Exento = ((.Item("17").Total) / 2)
					End If
				Else
					If ((.Item("17").Total) / 2) > (mVIVIENDA * 10) Then
						.Item("17").Exento = (mVIVIENDA * 10)
					Else    'SI ES UN DÍA PROPORCIONAL
						.Item("17").Exento = ((.Item("17").Total) / 2)
					End If
				End If

				' Assigned, not accumulated, so EX17 holds only this concept's exempt amount.
				.Item("EX17").Total = .Item("17").Exento

				.Item("17").Gravado = .Item("17").Total - .Item("17").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same calculation as concept 17, applied to entry "18": double daily salary per day plus
	''' Cap2, added whole to PGR1.
	''' </summary>
	Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR
			Dim PR As CLS_PERIODO = mPERIODO
			Dim mVIVIENDA As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

			With mCONCEPTOS
				.Item("18").Total = ((.Item("18").Cap1 * TR.SueldoDiario * 2) + .Item("18").Cap2)
				.Item("PGR1").Total += .Item("18").Total


				.Item("18").Exento = 0
				' Same 5- or 10-unit exemption ceiling as concept 17, switching at two days.
				If .Item("18").Cap1 < 2 Then

					If ((.Item("18").Total) / 2) > (mVIVIENDA * 5) Then
						.Item("18").Exento = (mVIVIENDA * 5)
					Else    'SI ES UN DÍA PROPORCIONAL
						.Item("18").Exento = ((.Item("18").Total) / 2)
					End If
				Else
					If ((.Item("18").Total) / 2) > (mVIVIENDA * 10) Then
						.Item("18").Exento = (mVIVIENDA * 10)
					Else    'SI ES UN DÍA PROPORCIONAL
						.Item("18").Exento = ((.Item("18").Total) / 2)
					End If
				End If

				' EX18 is overwritten with this concept's exempt amount.
				.Item("EX18").Total = .Item("18").Exento

				.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
		End Try
	End Function

	Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim TR As CLS_TRABAJADORc = mTRABAJADOR
			Dim PR As CLS_PERIODO = mPERIODO
			Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim IMPORTE_GRAVADO As Double
			Dim mVIVIENDA As Double

			With CONC

				' Runs if either day count is non-zero or the concept is marked captured. Captured
				' with both counts zero changes nothing.
				If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
					' Cap2 takes precedence over Cap1 and skips all the exclusion checks below.
					If .Item("19").Cap2 <> 0 Then
						'Ahora el EXENTO para la dobleción no es prima dominical, sino VIVIENDA
						.Item("19").Total = (.Item("19").Cap2 * TR.SueldoDiario) * gPARAMS02.PrimaDominical
						mVIVIENDA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
						' Exemption is one base unit per day. Example: SueldoDiario 400,
						' PrimaDominical 0.25 and 2 days give 200. With a base of 100 the cap is
						' 200, which is not exceeded, so all 200 is exempt.
						If .Item("19").Total > (mVIVIENDA * .Item("19").Cap2) Then
							.Item("EX19").Total = (mVIVIENDA * .Item("19").Cap2)
							.Item("19").Exento = (mVIVIENDA * .Item("19").Cap2)
							.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
						Else
							.Item("EX19").Total = .Item("19").Total
							.Item("19").Exento = .Item("19").Total
							.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
						End If

					Else
						If .Item("19").Cap1 <> 0 Then

							' The key is wrapped in commas, so each list in gPARAMS02 must have
							' every entry, first and last included, surrounded by commas to match.
							' An exclusion clears Capturado and leaves Total and Exento untouched.
							If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TR.TipoTrabajador.Trim & ",") <> 0 Then
								.Item("19").Capturado = False
								Exit Function
							End If


							If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TR.ClaveDepartamento.Trim & ",") <> 0 Then
								.Item("19").Capturado = False
								Exit Function
							End If


							If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TR.ClavePuesto.Trim & ",") <> 0 Then
								.Item("19").Capturado = False
								Exit Function
							End If

							' A worker whose rest day is Sunday gets no premium on the Cap1 path.
							If TR.Descanso1.Trim = "DOMINGO" Or TR.Descanso2.Trim = "DOMINGO" Then
								.Item("19").Capturado = False
								Exit Function
							End If

							.Item("19").Total = (.Item("19").Cap1 * TR.SueldoDiario) * gPARAMS02.PrimaDominical
							mVIVIENDA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

							' Same one-base-unit-per-day ceiling as the Cap2 path. The result
							' fills EX19 and is not added to PGR1.
							If .Item("19").Total > (mVIVIENDA * .Item("19").Cap1) Then
								.Item("EX19").Total = (mVIVIENDA * .Item("19").Cap1)
								.Item("19").Exento = (mVIVIENDA * .Item("19").Cap1)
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

#End Region

End Class
