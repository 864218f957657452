' Computes the earning concepts 19 through 29 of one worker's payroll for one period. Each routine
' reads the captured fields Cap1, Cap2 and Cap3 of its concept in mCONCEPTOS and writes its Total,
' Exento and Gravado back into the same collection. Concepts 20, 20A, 22 to 25, 27, 28 and 29 add
' their whole Total to PGR1 with a zero Exento. Concept 19 and the vacation-premium routines split
' off an exempt part capped from GetSalarioMinimo_, store it in EX19 or EX21 and in EXEN, and add
' only the excess to PGR1. PGR1 and EXEN are running sums, so running a routine twice adds its
' amount twice; the proportional premium reads the totals of 20 and 20A, so those must be computed
' first. Errors are shown in a message box and swallowed, and any sums already added stay in
' place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
#If TARGET_DB = "PROCNASA" Then
Imports LORVAVEX.ESPIRIT.DATOS
#Else
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
#End If

Partial Public Class CLS_LORVINOR
	Implements I_FORMULARIO

	'****************************************************************************
	'                                   PROCESOS DE NOMINA
	'****************************************************************************
	Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mPERIODO
					With mCONCEPTOS
						' The concept is priced only when a day count was entered or it was
						' flagged as captured; otherwise its fields are left as they are, though
						' EX19 is still added to EXEN at the end. Cap2 takes precedence over Cap1.
						If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
							If .Item("19").Cap2 <> 0 Then
								' The premium is days times daily wage times the PrimaDominical
								' factor. For example, 2 days at 500 with a factor of 0.25 gives
								' 250. This Cap2 path applies none of the exclusion checks used on
								' the Cap1 path.
								.Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
								Dim mSalarioMinimo As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
								' The exempt cap is one GetSalarioMinimo_ value per day. With a
								' value of 200 and 2 days the cap is 400, so a premium of 250 is
								' wholly exempt. A premium of 1000 gives EX19 400, Exento 400 and
								' Gravado 600, and adds 600 to PGR1.
								If .Item("19").Total > (mSalarioMinimo * .Item("19").Cap2) Then
									.Item("EX19").Total = mSalarioMinimo * .Item("19").Cap2
									.Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (mSalarioMinimo * .Item("19").Cap2))
									.Item("19").Exento = mSalarioMinimo * .Item("19").Cap2
									.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
								Else
									' At or under the cap everything is exempt, Gravado becomes
									' zero, and PGR1 gets nothing.
									.Item("EX19").Total = .Item("19").Total
									.Item("19").Exento = .Item("19").Total
									.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
								End If
							Else
								If .Item("19").Cap1 <> 0 Then
									' Only a whole listed key excludes the worker, and a blank key
									' never does.
									If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
									If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
									If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
									' Workers whose rest day is Sunday get no premium. Every Exit
									' Function in this block leaves before the EXEN addition at
									' the end, so EX19 is not summed for excluded workers.
									If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function
									' Uses the same formula and exempt split as the Cap2 path,
									' with Cap1 as the day count.
									.Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
									Dim mSalarioMinimo As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
									If .Item("19").Total > (mSalarioMinimo * .Item("19").Cap1) Then
										.Item("EX19").Total = mSalarioMinimo * .Item("19").Cap1
										.Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (mSalarioMinimo * .Item("19").Cap1))
										.Item("19").Exento = mSalarioMinimo * .Item("19").Cap1
										.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
									Else
										.Item("EX19").Total = .Item("19").Total
										.Item("19").Exento = .Item("19").Total
										.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
									End If
								End If
							End If
						End If
						' Runs for every call that does not exit early and adds whatever EX19
						' holds, even when concept 19 was not priced in this call.
						.Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total
					End With
				End With
			End With
		Catch EX As Exception
			' The exception is only displayed; fields set before the failure stay set.
			MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + EX.Message)
		End Try
	End Function

	'****************************************************************************
	Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					' Sources are tried in the order Cap1, Cap2, Cap3, then the DVAC total, and
					' each day count is multiplied by SueldoDiario. For example, 6 days at 500
					' gives 3000.
					If .Item("20").Cap1 <> 0 Then
						.Item("20").Total = (.Item("20").Cap1 * mTRABAJADOR.SueldoDiario)
						' Only the Cap1 path copies its days into DVAC.Cap1; the Cap2 and Cap3
						' paths leave DVAC untouched.
						.Item("DVAC").Cap1 = .Item("20").Cap1
					Else
						If .Item("20").Cap2 <> 0 Then
							.Item("20").Total = (.Item("20").Cap2 * mTRABAJADOR.SueldoDiario)
						Else
							If .Item("20").Cap3 <> 0 Then
								.Item("20").Total = (.Item("20").Cap3 * mTRABAJADOR.SueldoDiario)
							Else
								' With no capture the days come from DVAC.Total and are written
								' back to Cap1, which the proportional vacation premium then sums
								' with 20A.Cap1. If DVAC.Total is zero or negative, Total keeps
								' its previous value and that value still reaches PGR1.
								If .Item("DVAC").Total > 0 Then
									.Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
									.Item("20").Cap1 = .Item("DVAC").Total
								End If
							End If
						End If
					End If
					' Vacation pay is fully taxable: the whole Total goes to PGR1 and Exento is
					' zero.
					.Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total
					.Item("20").Exento = 0
					.Item("20").Gravado = .Item("20").Total - .Item("20").Exento
				End With
			End With
		Catch EX As Exception
			MessageBox.Show("p_20_VACACIONES_: " + EX.Message)
		End Try
	End Function

	'****************************************************************************
	Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					' A captured entry always wins over DVAC. A captured zero sets Total to zero
					' and copies that zero into DVAC.Cap1.
					If .Item("20A").Capturado Then
						If .Item("20A").Cap1 <> 0 Then
							.Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
							.Item("DVAC").Cap1 = .Item("20A").Cap1
						Else
							.Item("20A").Total = 0
							.Item("DVAC").Cap1 = .Item("20A").Cap1
						End If
					Else
						' When not captured, the days come straight from DVAC.Total with no sign
						' check. They are mirrored into Cap1 so the proportional premium can count
						' them.
						.Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
						.Item("20A").Cap1 = .Item("DVAC").Total
					End If
					' As with concept 20, the whole amount is taxable.
					.Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
					.Item("20A").Exento = 0
					.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
				End With
			End With
		Catch EX As Exception
			MessageBox.Show("p_20A_VAC_NO_DISF_: " + EX.Message)
		End Try
	End Function

	'****************************************************************************
	Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				With mTRABAJADOR
					With mPERIODO
						With mCONCEPTOSANUALES
							' A captured premium bypasses the TipoPrimaVacacional modes: days in
							' Cap1 times SueldoDiario at f_pvaca percent, all of it put in EX21.
							' Exento, Gravado, PGR1 and EXEN are not touched on this path.
							If mCONCEPTOS.Item("21").Capturado = True Then
								mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
								mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
							Else
								'Propocional
								If gPARAMS02.TipoPrimaVacacional = "P" Then
									' gPARAMS02.TipoPrimaVacacional selects the mode: P is
									' proportional, A is on the anniversary and C is captured. Any
									' other value computes nothing.
									p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
									'Aniversario
								ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
									p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
									'Capturado
								ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
									p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
								End If
							End If
						End With
					End With
				End With
			End With
		Catch EX As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + EX.Message)
		End Try

	End Function
	Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
							ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				With mTRABAJADOR
					With mPERIODO
						' The yearly exempt ceiling is 15 times the GetSalarioMinimo_ value; for
						' example, 200 gives 3000.
						Dim mSALARIO_MINIMO_GENERAL As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
						' Through p_21_PRIMA_VACACIONAL_ this routine runs only when Capturado is
						' False, so from there the else branch is taken. The captured branch tries
						' Cap1 as days at f_pvaca percent, then Cap2 as a fixed amount, then Cap3
						' as a percent of vacation pay, and otherwise sets zero.
						If mCONCEPTOS.Item("21").Capturado = True Then
							If mCONCEPTOS.Item("21").Cap1 <> 0 Then
								mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
							Else
								If mCONCEPTOS.Item("21").Cap2 <> 0 Then
									mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
								Else
									If mCONCEPTOS.Item("21").Cap3 <> 0 Then
										mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
									Else
										mCONCEPTOS.Item("21").Total = 0
									End If
								End If
							End If
						Else
							' The premium is f_pvaca percent of the vacation pay from concepts 20
							' and 20A, so both must already be computed. For example, 3000 plus 0
							' at 25 percent gives 750. Cap1 records the combined days.
							mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
							mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
						End If
						' With annual accumulators the ceiling is shared across the year. At the
						' year's start the full ceiling applies; otherwise what EX21 has already
						' accumulated is subtracted, and the result is floored at zero.
						If Not mCONCEPTOSANUALES Is Nothing Then
							With mCONCEPTOSANUALES.Item("EX21")
								Dim MAXIMO_EXENTO_DISPONIBLE As Double
								If mPERIODO.IsAnioInicio Then
									MAXIMO_EXENTO_DISPONIBLE = mSALARIO_MINIMO_GENERAL
								Else
									MAXIMO_EXENTO_DISPONIBLE = mSALARIO_MINIMO_GENERAL - .AcumuladoAnual
								End If
								If MAXIMO_EXENTO_DISPONIBLE < 0 Then MAXIMO_EXENTO_DISPONIBLE = 0
								' For example, a ceiling of 3000 with 2500 accumulated leaves 500.
								' A premium of 750 then gives EX21 500, Exento 500 and Gravado
								' 250, and adds 250 to PGR1. A premium equal to the remaining
								' ceiling takes the else branch with the same outcome.
								If MAXIMO_EXENTO_DISPONIBLE > mCONCEPTOS.Item("21").Total Then
									mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
									mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
									mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
								Else
									mCONCEPTOS.Item("EX21").Total = MAXIMO_EXENTO_DISPONIBLE
									mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - MAXIMO_EXENTO_DISPONIBLE)
									mCONCEPTOS.Item("21").Exento = MAXIMO_EXENTO_DISPONIBLE
									mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
								End If
							End With
						Else
							' Without annual data the full ceiling applies to this period alone. A
							' zero or negative premium falls to the else branch and is recorded
							' entirely as exempt.
							If mCONCEPTOS.Item("21").Total > mSALARIO_MINIMO_GENERAL And mCONCEPTOS.Item("21").Total > 0 Then
								mCONCEPTOS.Item("EX21").Total = mSALARIO_MINIMO_GENERAL
								mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - mSALARIO_MINIMO_GENERAL)
								mCONCEPTOS.Item("21").Exento = mSALARIO_MINIMO_GENERAL
								mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
							Else
								mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
								mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
								mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
							End If
						End If
						' Adds the exempt part to the shared EXEN sum.
						mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total
					End With
				End With
			End With
		Catch EX As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + EX.Message)
		End Try

	End Function
	Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
							ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				With mTRABAJADOR
					With mPERIODO
						Dim mANIOS As Double = 0, mFECHA As Date, mVacaciones_Anuales As Integer = 0
						' Uses the same 15-times ceiling as the proportional mode.
						Dim mPrimaVacacional As Integer = 0, mSALARIO_MINIMO_GENERAL As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
						' A FechaIngreso equal to the default Date value means no hire date was
						' recorded, so FechaAlta is used instead.
						mFECHA = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
						mVacaciones_Anuales = mTRABAJADOR.f_vaca
						' CInt rounds f_pvaca to a whole percent before use, sending halves to the
						' nearest even number.
						mPrimaVacacional = CInt(mTRABAJADOR.f_pvaca)
						' The anniversary premium is paid only when the hire date is before the
						' period start and the anniversary in the year of the period start falls
						' inside the period.
						If mFECHA < CDate(mPERIODO.FechaInicial) And _
							CDate(mPERIODO.FechaInicial) <= New Date(mPERIODO.FechaInicial.Year, mFECHA.Month, mFECHA.Day) And _
							CDate(mPERIODO.FechaFinal) >= New Date(mPERIODO.FechaInicial.Year, mFECHA.Month, mFECHA.Day) Then
							mANIOS = DateDiff(DateInterval.Day, mFECHA, CDate(mPERIODO.FechaInicial).AddMonths(-2)) / 365
							mANIOS = Decimal.Truncate(mANIOS)
							mANIOS += 1
							' Reached only when the anniversary test passes; a 29 February hire
							' date makes that test throw in a non-leap year, which lands in the
							' Catch. The premium is the full yearly vacation days f_vaca times
							' SueldoDiario at the rounded percent. For example, 12 days at 500 and
							' 25 percent gives 1500, and the days are stored in Cap1.
							mCONCEPTOS.Item("21").Total = (mVacaciones_Anuales * mTRABAJADOR.SueldoDiario) * (mPrimaVacacional / 100)
							mCONCEPTOS.Item("21").Cap1 = mVacaciones_Anuales
							' The exempt split works exactly as in the proportional mode, against
							' the year's remaining ceiling.
							If Not mCONCEPTOSANUALES Is Nothing Then
								With mCONCEPTOSANUALES.Item("EX21")
									Dim MAXIMO_EXENTO_DISPONIBLE As Double
									If mPERIODO.IsAnioInicio Then
										MAXIMO_EXENTO_DISPONIBLE = mSALARIO_MINIMO_GENERAL
									Else
										MAXIMO_EXENTO_DISPONIBLE = mSALARIO_MINIMO_GENERAL - .AcumuladoAnual
									End If
									If MAXIMO_EXENTO_DISPONIBLE < 0 Then MAXIMO_EXENTO_DISPONIBLE = 0
									If MAXIMO_EXENTO_DISPONIBLE > mCONCEPTOS.Item("21").Total Then
										mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
										mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
										mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
									Else
										mCONCEPTOS.Item("EX21").Total = MAXIMO_EXENTO_DISPONIBLE
										mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - MAXIMO_EXENTO_DISPONIBLE)
										mCONCEPTOS.Item("21").Exento = MAXIMO_EXENTO_DISPONIBLE
										mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
									End If
								End With
							Else
								If mCONCEPTOS.Item("21").Total > mSALARIO_MINIMO_GENERAL And mCONCEPTOS.Item("21").Total > 0 Then
									mCONCEPTOS.Item("EX21").Total = mSALARIO_MINIMO_GENERAL
									mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - mSALARIO_MINIMO_GENERAL)
									mCONCEPTOS.Item("21").Exento = mSALARIO_MINIMO_GENERAL
									mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
								Else
									mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
									mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
									mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
								End If
							End If
						End If
						' Runs even when the anniversary is outside the period, adding whatever
						' EX21 already holds, because this path does not reset concept 21 or EX21.
						mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total
					End With
				End With
			End With
		Catch EX As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + EX.Message)
		End Try
	End Function
	Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
						ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				With mTRABAJADOR
					With mPERIODO
						Dim mSALARIO_MINIMO_GENERAL As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
						' Cap1 days at Cap2 percent of SueldoDiario needs both fields to be
						' nonzero; otherwise Cap3 is taken as a fixed amount. For example, 10 days
						' at 500 and 25 percent gives 1250. If neither applies, or Capturado is
						' False, Total keeps its previous value and is still split below.
						If mCONCEPTOS.Item("21").Capturado Then
							If mCONCEPTOS.Item("21").Cap1 <> 0 AndAlso mCONCEPTOS.Item("21").Cap2 <> 0 Then
								mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mCONCEPTOS.Item("21").Cap2 / 100)
							ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
								mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
							End If
						End If
						' The exempt split and the EXEN sum follow the same rules as the other two
						' modes.
						If Not mCONCEPTOSANUALES Is Nothing Then
							With mCONCEPTOSANUALES.Item("EX21")
								Dim MAXIMO_EXENTO_DISPONIBLE As Double
								If mPERIODO.IsAnioInicio Then
									MAXIMO_EXENTO_DISPONIBLE = mSALARIO_MINIMO_GENERAL
								Else
									MAXIMO_EXENTO_DISPONIBLE = mSALARIO_MINIMO_GENERAL - .AcumuladoAnual
								End If
								If MAXIMO_EXENTO_DISPONIBLE < 0 Then MAXIMO_EXENTO_DISPONIBLE = 0
								If MAXIMO_EXENTO_DISPONIBLE > mCONCEPTOS.Item("21").Total Then
									mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
									mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
									mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
								Else
									mCONCEPTOS.Item("EX21").Total = MAXIMO_EXENTO_DISPONIBLE
									mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - MAXIMO_EXENTO_DISPONIBLE)
									mCONCEPTOS.Item("21").Exento = MAXIMO_EXENTO_DISPONIBLE
									mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
								End If
							End With
						Else
							If mCONCEPTOS.Item("21").Total > mSALARIO_MINIMO_GENERAL And mCONCEPTOS.Item("21").Total > 0 Then
								mCONCEPTOS.Item("EX21").Total = mSALARIO_MINIMO_GENERAL
								mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - mSALARIO_MINIMO_GENERAL)
								mCONCEPTOS.Item("21").Exento = mSALARIO_MINIMO_GENERAL
								mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
							Else
								mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
								mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
								mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
							End If
						End If
						mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total
					End With
				End With
			End With
		Catch EX As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + EX.Message)
		End Try
	End Function

	'****************************************************************************
	Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' The first nonzero of Cap1, Cap2 and Cap3 becomes Total as a fixed amount. If all
				' are zero, Total keeps its previous value, which is still added to PGR1.
				If .Item("22").Cap1 <> 0 Then
					.Item("22").Total = .Item("22").Cap1
				Else
					If .Item("22").Cap2 <> 0 Then
						.Item("22").Total = .Item("22").Cap2
					Else
						If .Item("22").Cap3 <> 0 Then
							.Item("22").Total = .Item("22").Cap3
						End If
					End If
				End If
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("22").Total
				.Item("22").Exento = 0
				.Item("22").Gravado = .Item("22").Total - .Item("22").Exento
			End With
		Catch EX As Exception
			MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + EX.Message)
		End Try
	End Function

	'****************************************************************************
	Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' Cap1 is a fixed amount. Cap2 is a monthly amount prorated over a 30-day month by
				' the DNOM total; for example, 3000 with DNOM 15 gives 1500. Cap3 is not read.
				If .Item("23").Cap1 <> 0 Then
					.Item("23").Total = .Item("23").Cap1
				Else
					If .Item("23").Cap2 <> 0 Then
						.Item("23").Total = (.Item("23").Cap2 / 30) * .Item("DNOM").Total
					End If
				End If
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total
				.Item("23").Exento = 0
				.Item("23").Gravado = .Item("23").Total - .Item("23").Exento
			End With
		Catch EX As Exception
			MessageBox.Show("p_23_COMPENSACION_F_() : " + EX.Message)
		End Try
	End Function

	'****************************************************************************
	Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' Uses the same Cap1, Cap2, Cap3 precedence as concept 22, each taken as a fixed
				' amount.
				If .Item("24").Cap1 <> 0 Then
					.Item("24").Total = .Item("24").Cap1
				Else
					If .Item("24").Cap2 <> 0 Then
						.Item("24").Total = .Item("24").Cap2
					Else
						If .Item("24").Cap3 <> 0 Then
							.Item("24").Total = .Item("24").Cap3
						End If
					End If
				End If
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("24").Total
				.Item("24").Exento = 0
				.Item("24").Gravado = .Item("24").Total - .Item("24").Exento
			End With
		Catch EX As Exception
			MessageBox.Show("p_24_FONDO_FIJO_() : " + EX.Message)
		End Try
	End Function

	'****************************************************************************
	Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' Uses the same fixed-amount precedence as concept 22; with all captures zero, the
				' previous Total is what reaches PGR1.
				If .Item("25").Cap1 <> 0 Then
					.Item("25").Total = .Item("25").Cap1
				Else
					If .Item("25").Cap2 <> 0 Then
						.Item("25").Total = .Item("25").Cap2
					Else
						If .Item("25").Cap3 <> 0 Then
							.Item("25").Total = .Item("25").Cap3
						End If
					End If
				End If
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("25").Total
				.Item("25").Exento = 0
				.Item("25").Gravado = .Item("25").Total - .Item("25").Exento
			End With
		Catch EX As Exception
			MessageBox.Show("p_25_INCENTIVO_ : " + EX.Message)
		End Try
	End Function

	'****************************************************************************
	Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				With mPERIODO
					' Total is reset first, so outside the month's closing period the concept
					' contributes zero to PGR1. Only when IsMesFin is true does the first nonzero
					' capture become Total.
					mCONCEPTOS.Item("27").Total = 0
					If .IsMesFin Then
						If mCONCEPTOS.Item("27").Cap1 <> 0 Then
							mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1

						ElseIf mCONCEPTOS.Item("27").Cap2 <> 0 Then
							mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap2

						ElseIf mCONCEPTOS.Item("27").Cap3 <> 0 Then
							mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap3
						End If
					End If
					mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("27").Total
					mCONCEPTOS.Item("27").Exento = 0
					mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento
				End With
			End With
		Catch EX As Exception
			MessageBox.Show("p_27_AYUDA_RENTA_() : " + EX.Message)
		End Try
	End Function

	'****************************************************************************
	Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' Uses the same fixed-amount precedence as concept 22. A negative capture passes
				' the nonzero test and lowers PGR1.
				If .Item("28").Cap1 <> 0 Then
					.Item("28").Total = .Item("28").Cap1
				Else
					If .Item("28").Cap2 <> 0 Then
						.Item("28").Total = .Item("28").Cap2
					Else
						If .Item("28").Cap3 <> 0 Then
							.Item("28").Total = .Item("28").Cap3
						End If
					End If
				End If
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total
				.Item("28").Exento = 0
				.Item("28").Gravado = .Item("28").Total - .Item("28").Exento
			End With
		Catch EX As Exception
			MessageBox.Show("p_28_INTERESES_ : " + EX.Message)
		End Try
	End Function
	'****************************************************************************
	Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' Uses the same precedence; with all captures zero, the previous Total is what
				' reaches PGR1.
				If .Item("29").Cap1 <> 0 Then
					.Item("29").Total = .Item("29").Cap1
				Else
					If .Item("29").Cap2 <> 0 Then
						.Item("29").Total = .Item("29").Cap2
					Else
						If .Item("29").Cap3 <> 0 Then
							.Item("29").Total = .Item("29").Cap3
						End If
					End If
				End If
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total
				.Item("29").Exento = 0
				.Item("29").Gravado = .Item("29").Total - .Item("29").Exento
			End With
		Catch EX As Exception
			MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + EX.Message)
		End Try
	End Function
	'****************************************************************************

End Class
