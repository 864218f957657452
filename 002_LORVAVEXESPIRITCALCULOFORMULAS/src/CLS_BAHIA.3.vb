' Computes the payroll perception concepts 20 through 30 for one worker and period. These cover
' vacation pay, vacation premium, flat-amount perceptions and the year-end bonus. Each method
' writes Total, Exento and Gravado onto keyed entries of the concept collection, reading the
' captured inputs Cap1–Cap3, the Capturado flag and the worker's daily wage. The vacation premium
' entry point dispatches on gPARAMS02.TipoPrimaVacacional to proportional, anniversary or captured
' variants, which cap the exempt share at 15 minimum wages. Some methods read totals that other
' concepts set first (20, 20A, DVAC, DNOM), and several add into the shared accumulators EXEN,
' PGR1 and PGR2, so call order and single invocation per period matter. Errors are caught and
' shown in a message box, leaving the collection partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_BAHIA : Implements I_FORMULARIO


#Region "      FUNCIONES o METODOS de la formula "

#Region " Metodos PERCEPCIONES 20 - 36"


	''' <summary>
	''' Vacation pay. Only the first nonzero capture is used, in the order Cap1, Cap2, Cap3, then
	''' the DVAC fallback, so for example Cap1 = 6 with SueldoDiario = 300 gives Total = 1800 and
	''' DVAC.Cap1 = 6.
	''' </summary>
	Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
						   ByVal mPERIODO As CLS_PERIODO, _
						   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' If every capture is zero and DVAC.Total is not positive, no branch runs and
				' Total keeps whatever value it already held.
				If .Item("20").Cap1 <> 0 Then  'Días
					.Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
					' Copies the captured days into DVAC so later readers of DVAC.Cap1 see the
					' days actually paid.
					.Item("DVAC").Cap1 = .Item("20").Cap1
				ElseIf .Item("20").Cap2 <> 0 Then 'Importe
					.Item("20").Total = .Item("20").Cap2
				ElseIf .Item("20").Cap3 <> 0 Then  'Porcentaje
					' Cap3 is multiplied by the daily wage exactly like Cap1, not divided by 100.
					.Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
				ElseIf .Item("DVAC").Total > 0 Then
					.Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
					' Stores the days in Cap1 so the proportional premium can sum 20.Cap1 and
					' 20A.Cap1 as days.
					.Item("20").Cap1 = .Item("DVAC").Total
				End If
				' The whole vacation payment is taxable; the exempt part is always zero.
				.Item("20").Exento = 0.0R
				.Item("20").Gravado = .Item("20").Total - .Item("20").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Vacations not taken. When captured, Cap1 days times the daily wage; otherwise DVAC.Total
	''' days times the wage. Running this after p_20_VACACIONES_ overwrites DVAC.Cap1 with this
	''' concept's days.
	''' </summary>
	Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									   ByVal mPERIODO As CLS_PERIODO, _
									   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("20A").Capturado Then
					If .Item("20A").Cap1 <> 0 Then
						.Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
						mCONCEPTOS.Item("DVAC").Cap1 = mCONCEPTOS.Item("20A").Cap1
					Else
						.Item("20A").Total = 0
						' Cap1 is zero in this branch, so DVAC.Cap1 is cleared to zero.
						.Item("DVAC").Cap1 = .Item("20A").Cap1
					End If
				Else
					' Not captured: with DVAC.Total = 4 and SueldoDiario = 300, Total = 1200 and
					' Cap1 = 4.
					.Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
					.Item("20A").Cap1 = .Item("DVAC").Total
				End If
				.Item("20A").Exento = 0.0R
				.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Vacation premium entry point. A captured value is handled here at 25% of Cap1 days;
	''' otherwise the configured variant computes it.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
								ByVal mPERIODO As CLS_PERIODO, _
								ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
								ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				'DIAS VACACIONALES PARA CALCULO DE PRIMA VACACIONAL

				Dim TOPE_EXENTO_ANUAL As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

				If .Item("21").Capturado Then
					.Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
					' A zero total leaves EX21 and the exempt and taxable parts of 21 untouched.
					' Example: Cap1 = 12 and wage 500 give 1500, which is below 3000, so it is
					' fully exempt. A total equal to the ceiling takes the Else branch, with the
					' same result.
					If .Item("21").Total <> 0 Then
						If TOPE_EXENTO_ANUAL > .Item("21").Total Then
							.Item("EX21").Total = .Item("21").Total
							.Item("21").Exento = .Item("21").Total
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						Else
							.Item("EX21").Total = TOPE_EXENTO_ANUAL
							.Item("21").Exento = TOPE_EXENTO_ANUAL
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						End If
					End If
				Else
					' Any type other than P, A or C leaves concept 21 unchanged. This captured
					' branch does not add EX21 into EXEN, unlike the proportional and anniversary
					' variants.
					If gPARAMS02.TipoPrimaVacacional = "P" Then
						p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
					ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
						p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
					ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
						p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Proportional premium, derived from the vacation totals of 20 and 20A. The exempt cap is
	''' reduced by what was already exempted this year, and the exempt amount is added to EXEN.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
														ByVal mPERIODO As CLS_PERIODO, _
														ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
														ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS

				Dim mINC As CLS_CONCEPTO
				Dim TOPE_EXENTO_ANUAL As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
				Dim TOPE_EXENTO_PER As Double
				'PRIMA VACACIONAL PROPORCIONAL
				If .Item("21").Capturado Then
					If .Item("21").Cap1 <> 0 Then   'Días vacaciones proporcional
						.Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
					ElseIf .Item("21").Cap2 <> 0 Then  'Importe
						.Item("21").Total = .Item("21").Cap2
					' Cap3 is a percentage of the combined vacation pay, e.g. (1800 + 1200) × 30 /
					' 100 = 900.
					ElseIf .Item("21").Cap3 <> 0 Then  'Porcentaje
						.Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
					Else
						.Item("21").Total = 0.0R
					End If
				Else
					' Requires 20 and 20A to be computed first. The premium is 25% of their
					' totals, and Cap1 records the combined days.
					.Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
					.Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
					'DIAS PRIMA VACACIONAL PARA EL SAT
				End If

				' With annual accumulations, the cap left for this period is the annual ceiling
				' minus EX21 already accumulated, or the full ceiling in the first period of the
				' year. Example: 3000 − 1200 = 1800.
				If Not mCONCEPTOSANUALES Is Nothing Then
					mINC = mCONCEPTOSANUALES.Item("EX21")
					If mPERIODO.IsAnioInicio Then
						TOPE_EXENTO_PER = TOPE_EXENTO_ANUAL
					Else
						' Equality is tested on the string forms of the two doubles; a match means
						' the ceiling is exhausted.
						If TOPE_EXENTO_ANUAL.ToString = mINC.AcumuladoAnual.ToString Then
							TOPE_EXENTO_PER = 0
						Else
							TOPE_EXENTO_PER = TOPE_EXENTO_ANUAL - mINC.AcumuladoAnual
						End If
					End If

					' Clamps an over-accumulated year to zero remaining exemption.
					If TOPE_EXENTO_PER < 0 Then
						TOPE_EXENTO_PER = 0.0R
					End If

					' Strictly greater: a total equal to the remaining cap falls to the next
					' branch, which yields the same split.
					If TOPE_EXENTO_PER > .Item("21").Total Then
						.Item("EX21").Total = .Item("21").Total
						.Item("21").Exento = .Item("21").Total
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					ElseIf TOPE_EXENTO_PER > 0 Then  'EXENTO MENOR AL TOPE
						.Item("EX21").Total = TOPE_EXENTO_PER
						mINC = .Item("PGR1")
						' The taxable excess is also added to PGR1.
						mINC.Total += (.Item("21").Total - TOPE_EXENTO_PER)
						.Item("21").Exento = TOPE_EXENTO_PER
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					Else 'EXENTO NULO
						.Item("EX21").Total = 0.01
						mINC = .Item("PGR1")
						mINC.Total += (.Item("21").Total - .Item("EX21").Total)
						.Item("21").Exento = 0.01
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					End If
				Else
					' Without annual data the full annual ceiling applies directly. A zero or
					' negative total goes to the Else branch, making Exento equal to Total.
					If TOPE_EXENTO_ANUAL < .Item("21").Total And .Item("21").Total > 0 Then
						.Item("EX21").Total = TOPE_EXENTO_ANUAL
						.Item("21").Exento = TOPE_EXENTO_ANUAL
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					Else
						.Item("EX21").Total = .Item("21").Total
						.Item("21").Exento = .Item("21").Total
						.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
					End If
				End If

				' EXEN accumulates on each call, so running this twice in one period adds EX21
				' twice.
				mINC = .Item("EXEN")
				mINC.Total += .Item("EX21").Total

			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Anniversary premium. It is paid only when the hire date's anniversary in the fiscal year
	''' falls inside the evaluation window chosen by Frecuencia_PrimaVac. Days and percentage come
	''' from the integration table by seniority.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
														ByVal mPERIODO As CLS_PERIODO,
														ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
														ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				'PRIMA VACACIONAL ANIVERSARIO	
				Dim mINC As CLS_CONCEPTO
				Dim ES_ANIVERSARIO As Boolean = False
				Dim FECHA_INICIAL As Date
				Dim FECHA_FINAL As Date
				Dim MES As String
				Dim TOPE_EXENTO_ANUAL As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
				Dim TOPE_EXENTO_PER As Double
				Dim ANT As Double
				Dim FECHA_INGRESO As Date
				' A zero FechaIngreso (midnight of the default date) falls back to FechaAlta.
				FECHA_INGRESO = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
				Dim dr() As DataRow
				Dim DIAS_VACACIONES As Integer = 0
				Dim DIAS_PRIMA_VACACIONAL As Integer = 0

				' A 29 February hire date moves to 28 February in a non-leap period, so the
				' anniversary string below remains a valid date.
				If Not mPERIODO.IsBisiesto And CStr(FECHA_INGRESO.Day) = "29" And CStr(FECHA_INGRESO.Month) = "2" Then
					FECHA_INGRESO = FECHA_INGRESO.AddDays(-1)
				End If
				' Builds the anniversary as day/month/fiscal-year text; CDate later parses it
				' using the current culture's date order.
				MES = FECHA_INGRESO.Day.ToString & "/" & FECHA_INGRESO.Month.ToString & "/" & CStr(mPERIODO.Ejercicio).Trim

				' PA: the window is the period itself, and every period is eligible.
				If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
					FECHA_INICIAL = mPERIODO.FechaInicial
					FECHA_FINAL = mPERIODO.FechaFinal
					ES_ANIVERSARIO = True
				End If


				' IM/FM: the window spans the whole accumulation month, from day 1 to Dias_Mes.
				' Only the first (IM) or last (FM) period of that month is eligible; any other
				' frequency never pays.
				If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
					FECHA_INICIAL = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
					FECHA_FINAL = CDate(CStr(mPERIODO.Dias_Mes & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio)))

					If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
						ES_ANIVERSARIO = True
					End If

					If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
						ES_ANIVERSARIO = True
					End If


				End If

				' Worker defaults, replaced below when a matching table row exists.
				DIAS_VACACIONES = mTRABAJADOR.f_vaca
				DIAS_PRIMA_VACACIONAL = mTRABAJADOR.f_pvaca

				' The worker must be hired before the window starts, and the anniversary must fall
				' within the window, inclusive on both ends.
				If ES_ANIVERSARIO = True And FECHA_INGRESO < FECHA_INICIAL And FECHA_INICIAL <= CDate(MES) And FECHA_FINAL >= CDate(MES) Then
					' Seniority is counted to two months before the period start. Example: hired
					' 15/3/2015, period starting 1/3/2020 gives 1752 days to 1/1/2020, 1752 / 365
					' ≈ 4.8, truncated to 4, plus 1 = 5 years.
					ANT = (DateDiff(DateInterval.Day, FECHA_INGRESO, mPERIODO.FechaInicial.AddMonths(-2))) / 365
					ANT = CDbl(Decimal.Truncate(ANT))
					ANT = ANT + 1

					' Looks up the row for the worker type and seniority year; with no match the
					' worker defaults stay.
					dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

					If dr.Length > 0 Then

						DIAS_VACACIONES = CInt(dr(0).Item("dias_vacaciones"))

						' porcentaje_prima is a whole percentage, divided by 100 below.
						DIAS_PRIMA_VACACIONAL = CInt(dr(0).Item("porcentaje_prima"))

					End If

					' Example: 12 days × 500 × 25 / 100 = 1500.
					.Item("21").Total = DIAS_VACACIONES * mTRABAJADOR.SueldoDiario * (DIAS_PRIMA_VACACIONAL / 100)
					.Item("21").Cap1 = DIAS_VACACIONES

					' Same remaining-cap logic as the proportional variant, except the taxable
					' excess is not added to PGR1.
					If Not mCONCEPTOSANUALES Is Nothing Then
						mINC = mCONCEPTOSANUALES.Item("EX21")
						If mPERIODO.IsAnioInicio Then
							TOPE_EXENTO_PER = TOPE_EXENTO_ANUAL
						Else
							If TOPE_EXENTO_ANUAL.ToString.Trim = mINC.AcumuladoAnual.ToString.Trim Then
								TOPE_EXENTO_PER = 0
							Else
								TOPE_EXENTO_PER = TOPE_EXENTO_ANUAL - mINC.AcumuladoAnual
							End If
						End If

						If TOPE_EXENTO_PER < 0 Then
							TOPE_EXENTO_PER = 0.0R
						End If

						If TOPE_EXENTO_PER > .Item("21").Total Then
							.Item("EX21").Total = .Item("21").Total
							.Item("21").Exento = .Item("21").Total
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						ElseIf TOPE_EXENTO_PER > 0 Then  'TOPE ANUAL NO AGOTADO
							.Item("EX21").Total = TOPE_EXENTO_PER
							.Item("21").Exento = TOPE_EXENTO_PER
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						ElseIf TOPE_EXENTO_PER = 0 Then
							.Item("EX21").Total = 0.01
							.Item("21").Exento = 0.01
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						End If
					Else
						If TOPE_EXENTO_ANUAL < .Item("21").Total And .Item("21").Total > 0 Then
							.Item("EX21").Total = TOPE_EXENTO_ANUAL
							.Item("21").Exento = TOPE_EXENTO_ANUAL
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						Else
							.Item("EX21").Total = .Item("21").Total
							.Item("21").Exento = .Item("21").Total
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						End If
					End If

				End If

				' Runs even when no anniversary matched, adding whatever EX21.Total already held
				' into EXEN.
				mINC = .Item("EXEN")
				mINC.Total += .Item("EX21").Total

			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Captured premium. The amount comes only from captures and is compared with the full annual
	''' ceiling, ignoring prior accumulation; EXEN is not updated.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
														ByVal mPERIODO As CLS_PERIODO, _
														ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
														ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS

				Dim TOPE_EXENTO_ANUAL As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

				If .Item("21").Capturado Then

					' Needs both days and percentage, e.g. 10 × 400 × 30 / 100 = 1200; otherwise
					' Cap3 is taken as the amount.
					If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then  'Porcentaje
						.Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
					ElseIf .Item("21").Cap3 <> 0 Then
						.Item("21").Total = .Item("21").Cap3
					End If

					If .Item("21").Total <> 0 Then
						If TOPE_EXENTO_ANUAL > .Item("21").Total Then
							.Item("EX21").Total = .Item("21").Total
							.Item("21").Exento = .Item("21").Total
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						Else
							.Item("EX21").Total = TOPE_EXENTO_ANUAL
							.Item("21").Exento = TOPE_EXENTO_ANUAL
							.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
						End If
					End If
				End If
				' Uncaptured or zero premiums are fully taxable, with no exemption recorded.
				If Not .Item("21").Capturado OrElse .Item("21").Total = 0 Then
					.Item("21").Exento = 0.0R
					.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
		End Try
	End Function

	'============================================================================= 22 PRODUCTIVIDAD
	Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
						ByVal mPERIODO As CLS_PERIODO, _
						ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		' Productivity bonus. Cap1, Cap2 and Cap3 are all taken as plain amounts, and the first
		' nonzero one wins. If all are zero, Total keeps its prior value; the result is fully
		' taxable.
		Try
			With mCONCEPTOS
				If .Item("22").Cap1 <> 0 Then  'Importe
					.Item("22").Total = .Item("22").Cap1

				ElseIf .Item("22").Cap2 <> 0 Then  'Porcentaje
					.Item("22").Total = .Item("22").Cap2

				ElseIf .Item("22").Cap3 <> 0 Then  'Calculo
					.Item("22").Total = .Item("22").Cap3

				End If
				.Item("22").Exento = 0.0R
				.Item("22").Gravado = .Item("22").Total - .Item("22").Exento
			End With

		Catch ex As Exception
			MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
		End Try
	End Function


	'================================================================================ 23 C P_F S.DESC.
	Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
						ByVal mPERIODO As CLS_PERIODO, _
						ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		' Compensation. Cap1 is a flat amount, while Cap2 is a monthly amount prorated over a
		' 30-day month by DNOM days, so DNOM must already hold the period's days. Example: 3000 /
		' 30 × 15 = 1500.
		Try
			With mCONCEPTOS

				If .Item("23").Cap1 <> 0 Then  'Importe
					.Item("23").Total = .Item("23").Cap1

				ElseIf .Item("23").Cap2 <> 0 Then  'Porcentaje
					.Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total
				End If

				.Item("23").Exento = 0.0R
				.Item("23").Gravado = .Item("23").Total - .Item("23").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
		End Try
	End Function

	'=============================================================================== 24 FONDO FIJO
	Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
				ByVal mPERIODO As CLS_PERIODO, _
				ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		' Fixed fund. The first nonzero capture is copied as the amount, and the result is fully
		' taxable.
		Try
			With mCONCEPTOS
				If .Item("24").Cap1 <> 0 Then  'Importe
					.Item("24").Total = .Item("24").Cap1

				ElseIf .Item("24").Cap2 <> 0 Then  'Porcentaje
					.Item("24").Total = .Item("24").Cap2

				ElseIf .Item("24").Cap3 <> 0 Then  'Calculo
					.Item("24").Total = .Item("24").Cap3

				End If
				.Item("24").Exento = 0.0R
				.Item("24").Gravado = .Item("24").Total - .Item("24").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
		End Try
	End Function


	'================================================================================= 25 INCENTIVO
	Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
					ByVal mPERIODO As CLS_PERIODO, _
					ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		' Incentive. It uses the same first-nonzero-capture rule and is fully taxable.
		Try
			With mCONCEPTOS
				If .Item("25").Cap1 <> 0 Then  'Importe
					.Item("25").Total = .Item("25").Cap1

				ElseIf .Item("25").Cap2 <> 0 Then  'Porcentaje
					.Item("25").Total = .Item("25").Cap2

				ElseIf .Item("25").Cap3 <> 0 Then  'Calculo
					.Item("25").Total = .Item("25").Cap3

				End If
				.Item("25").Exento = 0.0R
				.Item("25").Gravado = .Item("25").Total - .Item("25").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
		End Try
	End Function


	'================================================================================= 27 AYUDA RENTA
	Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
				ByVal mPERIODO As CLS_PERIODO, _
				ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


		' Rent assistance. The first nonzero capture becomes the total, with no exemption.
		Try
			With mCONCEPTOS

				If .Item("27").Cap1 <> 0 Then  'Importe
					.Item("27").Total = .Item("27").Cap1

				ElseIf .Item("27").Cap2 <> 0 Then  'Porcentaje
					.Item("27").Total = .Item("27").Cap2

				ElseIf .Item("27").Cap3 <> 0 Then  'Calculo
					.Item("27").Total = .Item("27").Cap3

				End If

				.Item("27").Exento = 0.0R
				.Item("27").Gravado = .Item("27").Total - .Item("27").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
		End Try
	End Function

	'================================================================================ 28 INTERESES
	Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
	   ByVal mPERIODO As CLS_PERIODO, _
	   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		' Interest. The first nonzero capture is taken as the amount and is fully taxable.
		Try
			With mCONCEPTOS
				If .Item("28").Cap1 <> 0 Then  'Importe
					.Item("28").Total = .Item("28").Cap1

				ElseIf .Item("28").Cap2 <> 0 Then  'Porcentaje
					.Item("28").Total = .Item("28").Cap2

				ElseIf .Item("28").Cap3 <> 0 Then  'Calculo
					.Item("28").Total = .Item("28").Cap3

				End If

				.Item("28").Exento = 0.0R
				.Item("28").Gravado = .Item("28").Total - .Item("28").Exento

			End With
		Catch ex As Exception
			MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
		End Try
	End Function


	'======================================================================== 29 OTRAS PERCEPCIONES
	Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
	  ByVal mPERIODO As CLS_PERIODO, _
	  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		' Other perceptions. The first nonzero capture becomes the total, with no exemption.
		Try
			With mCONCEPTOS
				If .Item("29").Cap1 <> 0 Then  'Importe
					.Item("29").Total = .Item("29").Cap1

				ElseIf .Item("29").Cap2 <> 0 Then  'Porcentaje
					.Item("29").Total = .Item("29").Cap2

				ElseIf .Item("29").Cap3 <> 0 Then  'Calculo
					.Item("29").Total = .Item("29").Cap3

				End If
				.Item("29").Exento = 0.0R
				.Item("29").Gravado = .Item("29").Total - .Item("29").Exento

			End With
		Catch ex As Exception
			MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
		End Try
	End Function


	''================================================================================ 30 AGUINALDO
	Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
												ByVal mPERIODO As CLS_PERIODO, _
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
												ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

		' Year-end bonus. Captured days or amount apply, otherwise Cap1 days times the wage.
		' Unlike the vacation premium, mANUALES is required here because EX30's annual
		' accumulation is read unconditionally.
		Try
			Dim mINC As CLS_CONCEPTO
			Dim EXEN_30 As Double
			With mCONCEPTOS

				If .Item("30").Capturado Then

					If .Item("30").Cap1 <> 0 Then  'Días
						.Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario

					ElseIf .Item("30").Cap2 <> 0 Then  'Importe
						.Item("30").Total = .Item("30").Cap2

					Else
						.Item("30").Total = 0
					End If
				Else
					.Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
				End If
				'AFECTACION AL EXENTO DE AGUINALDO [ SS (30 SALARIOS MINIMOS) ]
				EXEN_30 = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
				' The remaining exemption is 30 minimum wages minus EX30 already exempted this
				' year, floored at zero. Example: 6000 − 2000 = 4000.
				EXEN_30 -= mANUALES.Item("EX30").AcumuladoAnual
				EXEN_30 = IIf(EXEN_30 < 0, 0, EXEN_30)

				' A total of 5000 against 4000 remaining gives Exento 4000, Gravado 1000 and PGR2
				' += 1000.
				If .Item("30").Total > EXEN_30 Then
					.Item("EX30").Total = EXEN_30
					mINC = .Item("PGR2")
					mINC.Total += (.Item("30").Total - .Item("EX30").Total)
					.Item("30").Exento = EXEN_30
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				Else
					' Fully exempt case: the addition to PGR2 is zero.
					.Item("EX30").Total = .Item("30").Total
					mINC = .Item("PGR2")
					mINC.Total += (.Item("30").Total - .Item("EX30").Total)
					.Item("30").Exento = .Item("30").Total
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				End If

			End With

		Catch ex As Exception
			MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
		End Try
	End Function

#End Region


#End Region

End Class
