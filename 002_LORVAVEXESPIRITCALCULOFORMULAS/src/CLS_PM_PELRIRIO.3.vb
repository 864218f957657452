' Computes one worker's earnings concepts for a payroll period: rest day worked, Sunday premium,
' vacations, advance vacations, vacation seventh day, vacation premium, productivity award and
' other earnings. Each method reads and writes items of the shared concept collection by code,
' setting Total, Exento and Gravado, and fills companion items such as EX18, EX19, EX21, PGR1 and
' EXEN. Exemption caps come from gPARAMS02, either the daily UMA or the minimum wage. The
' proportional vacation premium reads the Total and Cap1 of items 20 and 20A, so the vacation
' methods must run before it. Any exception is caught and shown in a message box, and the method
' returns no value.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.FORMULAS
Imports System.Data
Imports System.Data.OleDb

Partial Public Class CLS_PM_PELRIRIO : Implements I_FORMULARIO

#Region "PERCEPCIONES"
	''' <summary>
	''' Rest day worked. The total pays double: days in Cap1 times the daily wage times 2. Half of
	''' the total is exempt, up to 5 reference wages when Cap1 is below 2 and up to 10 otherwise.
	''' Example: wage 300, Cap1 1 and reference 100 give a total of 600; half is 300, under the cap
	''' of 500, so 300 is exempt and 300 is taxed.
	''' </summary>
	Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					Dim UMARef As Double
					' AplicaUma is compared as text; only "SI" selects the daily UMA.
					UMARef = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
					' When the item is not captured, Total keeps the value it already holds, and
					' the exemption below is still worked out from it.
					If .Item("18").Capturado Then
						If .Item("18").Cap1 <> 0 Then
							.Item("18").Total = ((.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2))
						ElseIf .Item("18").Cap2 <> 0 Then
							.Item("18").Total = .Item("18").Cap2
						Else
							.Item("18").Total = 0
						End If
					End If
					.Item("18").Exento = 0
					' A Cap1 of zero also falls here, so an amount entered through Cap2 always
					' uses the 5-wage cap.
					If .Item("18").Cap1 < 2 Then
						If (.Item("18").Total / 2) > (UMARef * 5) Then
							.Item("18").Exento = UMARef * 5
						Else
							.Item("18").Exento = (.Item("18").Total / 2)
						End If
					Else
						If ((.Item("18").Total / 2) > (UMARef * 10)) Then
							.Item("18").Exento = UMARef * 10
						Else
							.Item("18").Exento = (.Item("18").Total / 2)
						End If
					End If
					.Item("EX18").Total = .Item("18").Exento

					.Item("18").Gravado = .Item("18").Total - .Item("18").Exento
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sunday premium. The total is the number of Sundays times the daily wage times the premium
	''' factor. The exempt part is capped at one reference wage per Sunday. Example: 2 Sundays, wage
	''' 400 and factor 0.25 give 200; with a reference of 100 the cap is 200, and since the total
	''' does not exceed it, all 200 is exempt.
	''' </summary>
	Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					' Cap2 is tested first, so it wins when both counts are set. The Cap2 path
					' skips the exclusion checks that the Cap1 path applies.
					If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
						If .Item("19").Cap2 <> 0 Then
							.Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
							Dim UMARef As Double
							UMARef = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
							If .Item("19").Total > (UMARef * .Item("19").Cap2) Then
								.Item("EX19").Total = UMARef * .Item("19").Cap2
								.Item("19").Exento = UMARef * .Item("19").Cap2
								.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
							Else
								.Item("EX19").Total = .Item("19").Total
								.Item("19").Exento = .Item("19").Total
								.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
							End If
						ElseIf .Item("19").Cap1 <> 0 Then    ' por dias trabajados
							' Each exclusion parameter is a comma-separated list. The worker's key
							' is wrapped in commas, so only a whole entry matches; an entry at
							' either end matches only if the list also starts or ends with a
							' comma.
							If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
								' An excluded worker has the item marked as not captured, and the
								' method exits without touching Total, Exento or EX19.
								.Item("19").Capturado = False
								Exit Function
							End If
							If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
								.Item("19").Capturado = False
								Exit Function
							End If
							If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
								.Item("19").Capturado = False
								Exit Function
							End If
							' Workers whose first or second rest day is Sunday get no premium.
							If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
								.Item("19").Capturado = False
								Exit Function
							End If
							.Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
							Dim UMARef As Double
							UMARef = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
							If .Item("19").Total > (UMARef * .Item("19").Cap1) Then
								.Item("EX19").Total = UMARef * .Item("19").Cap1
								.Item("19").Exento = UMARef * .Item("19").Cap1
								.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
							Else
								.Item("EX19").Total = .Item("19").Total
								.Item("19").Exento = .Item("19").Total
								.Item("19").Gravado = .Item("19").Total - .Item("19").Exento
							End If
						End If
					End If
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Vacation pay, fully taxed. A captured Cap1 is a number of days and is copied to DVAC.Cap1;
	''' without Cap1, Cap2 is taken as the amount. When not captured, a positive DVAC.Total is used
	''' as the days. In both cases the days end up in Cap1, which the proportional premium later
	''' adds up.
	''' </summary>
	Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			Dim Importe As String
			Dim longitud As Integer
			With mTRABAJADOR
				With mCONCEPTOS
					If .Item("20").Capturado Then
						If .Item("20").Cap1 <> 0 Then
							.Item("20").Total = (.Item("20").Cap1 * mTRABAJADOR.SueldoDiario)
							.Item("DVAC").Cap1 = .Item("20").Cap1
						Else
							.Item("20").Total = .Item("20").Cap2
						End If
					Else
						' When DVAC holds zero or less, Total keeps its existing value.
						If .Item("DVAC").Total > 0 Then
							.Item("20").Total = (mTRABAJADOR.SueldoDiario * .Item("DVAC").Total)
							.Item("20").Cap1 = .Item("DVAC").Total
						End If
					End If
					.Item("20").Exento = 0
					.Item("20").Gravado = .Item("20").Total - .Item("20").Exento
				End With
			End With

		Catch ex As Exception
			MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Advance vacation pay, following the same rules as item 20 but using DVAA as its day source.
	''' It is fully taxed.
	''' </summary>
	Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					If .Item("20F").Capturado Then
						If .Item("20F").Cap1 <> 0 Then
							.Item("20F").Total = (.Item("20F").Cap1 * mTRABAJADOR.SueldoDiario)
							.Item("DVAA").Cap1 = .Item("20F").Cap1
						Else
							.Item("20F").Total = .Item("20F").Cap2
						End If
					Else
						If .Item("DVAA").Total > 0 Then
							.Item("20F").Total = (mTRABAJADOR.SueldoDiario * .Item("DVAA").Total)
							.Item("20F").Cap1 = .Item("DVAA").Total
						End If
					End If
					.Item("20F").Exento = 0
					.Item("20F").Gravado = .Item("20F").Total - .Item("20F").Exento
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Vacation seventh day, fully taxed. When captured, Cap1 is taken as the amount itself.
	''' Otherwise the day count in SEPVA.Total is stored in Cap1 and multiplied by the daily wage.
	''' </summary>
	Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mTRABAJADOR
				With mPERIODO
					With mCONCEPTOS
						If .Item("20C").Capturado Then
							.Item("20C").Total = .Item("20C").Cap1
						Else
							Dim Dias As Double = .Item("SEPVA").Total
							.Item("20C").Cap1 = Dias

							.Item("20C").Total = Dias * mTRABAJADOR.SueldoDiario

						End If
						.Item("20C").Exento = 0
						.Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Vacation premium entry point. A captured premium is worked out here with a 15-wage exemption
	''' cap, which does not reduce the annual balance and is not added to EXEN. When it is not
	''' captured, TipoPrimaVacacional picks the variant: P for proportional, A for anniversary, C
	''' for captured. Any other value leaves the item as it is.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			With mTRABAJADOR
				With mPERIODO
					Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
					With oCONCEPTOS
						Dim oCONCEPTO As CLS_CONCEPTO
						Dim UMARef As Double
						' The reference already covers 15 days, so it is the full exemption cap.
						UMARef = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
						If oCONCEPTOS.Item("21").Capturado Then
							If .Item("21").Cap1 <> 0 Then
								.Item("21").Total = ((.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100))
							ElseIf .Item("21").Cap2 <> 0 Then
								.Item("21").Total = .Item("21").Cap2
							Else
								.Item("21").Total = 0
							End If
							.Item("EX21").Total = 0
							' A zero total leaves Exento and Gravado as they were, while EX21 is
							' reset to zero.
							If .Item("21").Total <> 0 Then
								If UMARef > .Item("21").Total Then
									.Item("EX21").Total = .Item("21").Total
									.Item("21").Exento = .Item("21").Total
									.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
								Else
									.Item("EX21").Total = UMARef
									.Item("21").Exento = UMARef
									.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
								End If
							End If
						Else
							If gPARAMS02.TipoPrimaVacacional = "P" Then
								p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, oCONCEPTOS, mCONCEPTOSANUALES)
							ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
								p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, oCONCEPTOS, mCONCEPTOSANUALES)
							ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
								p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, oCONCEPTOS, mCONCEPTOSANUALES)
							End If
						End If
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Proportional vacation premium. When not captured, it is the f_pvaca percentage of the
	''' vacation amounts 20 plus 20A, and Cap1 takes their combined days. Example: vacations of 3000
	''' at 25% give 750. Cap3, when captured, is a percentage applied to the same amounts.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try

			Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			With mTRABAJADOR
				With mPERIODO
					Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
					With oCONCEPTOS
						Dim oCONCEPTO As CLS_CONCEPTO
						Dim UMARef As Double
						UMARef = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
						If .Item("21").Capturado Then
							If .Item("21").Cap1 <> 0 Then
								.Item("21").Total = ((.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100))
							ElseIf .Item("21").Cap2 <> 0 Then
								.Item("21").Total = .Item("21").Cap2
							ElseIf .Item("21").Cap3 <> 0 Then
								.Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
							Else
								.Item("21").Total = 0
							End If
						Else
							.Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100))
							.Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
						End If
						' The exemption is a yearly allowance of 15 reference wages, less what
						' EX21 has already accumulated in the year. The full allowance applies in
						' the first period of the year.
						Dim UMANeta As Double
						If Not oCONCEPTOSANUALES Is Nothing Then
							oCONCEPTO = oCONCEPTOSANUALES.Item("EX21")
							If mPERIODO.IsAnioInicio Then
								UMANeta = UMARef
							Else
								' Equal text forms of the cap and the accumulated amount count as
								' fully used. Otherwise the difference is taken and then clamped
								' at zero. Example: cap 1500 and accumulated 1000 leave 500, so a
								' premium of 750 is 500 exempt and 250 taxed.
								If UMARef.ToString = oCONCEPTO.AcumuladoAnual.ToString Then
									UMANeta = 0
								Else
									UMANeta = UMARef - oCONCEPTO.AcumuladoAnual
								End If
							End If
							If UMANeta < 0 Then
								UMANeta = 0
							End If
							If UMANeta > .Item("21").Total Then
								.Item("EX21").Total = .Item("21").Total
								.Item("21").Exento = .Item("21").Total
								.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
							Else
								If UMANeta > 0 Then
									.Item("EX21").Total = UMANeta
									' Only this branch adds the taxed excess to PGR1.
									.Item("PGR1").Total += (.Item("21").Total - UMANeta)
									.Item("21").Exento = UMANeta
									.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
								Else
									.Item("EX21").Total = 0
									.Item("21").Exento = 0
									.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
								End If
							End If
						Else
							' Without annual data, the single-period cap of 15 reference wages
							' applies in full.
							If UMARef > .Item("21").Total Then
								.Item("EX21").Total = .Item("21").Total
								.Item("PGR1").Total += Math.Max(.Item("21").Total - UMARef, 0)
								.Item("21").Exento = .Item("21").Total
								.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
							Else
								.Item("EX21").Total = UMARef
								.Item("21").Exento = UMARef
								.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
							End If
						End If
						' EX21 is added to the running exempt total EXEN. This happens even when
						' EX21 was not set in this call.
						.Item("EXEN").Total += .Item("EX21").Total
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Anniversary vacation premium. It is paid only in the period, or month, whose date window
	''' contains the worker's hire anniversary within the fiscal year. Days and percentage come from
	''' the integration table, chosen by worker type and completed years of service. The exemption
	''' uses the same annual 15-wage allowance as the proportional variant.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			With mTRABAJADOR
				With mPERIODO
					Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
					With oCONCEPTOS

						' datos vacaciones
						Dim oCONCEPTO As CLS_CONCEPTO
						Dim Tabla As DataRow()
						Dim fAntiguedad As Date
						Dim Antiguedad As Double
						Dim Dias As Integer = 0
						Dim Prima As Integer = 0
						Dim UMA As Double
						Dim UMANeta As Double
						Dim Condicion As String
						Dim FechaCorte As Date
						Dim fINIDEF As Date
						Dim fFINDEF As Date
						Dim CalculoPRV As Boolean = False

						UMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
						' A hire date equal to the default Date value means none was entered, so
						' the enrolment date is used instead.
						fAntiguedad = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
						' In a non-leap period, a 29 February anniversary moves back to 28
						' February, so the anniversary date below can be built.
						If Not mPERIODO.IsBisiesto And fAntiguedad.Day.ToString = "29" And fAntiguedad.Month.ToString = "2" Then
							fAntiguedad = fAntiguedad.AddDays(-1)
						End If

						' The anniversary is built as day/month/fiscal year text and parsed with
						' CDate. Parsing it correctly depends on the current culture reading the
						' day first.
						Condicion = fAntiguedad.Day.ToString & "/" & fAntiguedad.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

						' PA uses the period's own dates. IM and FM use the whole accumulation
						' month, and the premium is worked out only in that month's first period
						' (IM) or last period (FM).
						If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
							fINIDEF = mPERIODO.FechaInicial
							fFINDEF = mPERIODO.FechaFinal
							CalculoPRV = True
						End If
						If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
							fINIDEF = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
							fFINDEF = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
							If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
								CalculoPRV = True
							End If
							If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
								CalculoPRV = True
							End If
						End If

						' The hire date must fall before the window, so the hire year itself pays
						' nothing. When the condition fails, item 21 keeps its prior values.
						If CalculoPRV And fAntiguedad < fINIDEF And fINIDEF <= CDate(Condicion) And fFINDEF >= CDate(Condicion) Then
							' Years of service run up to two months before the period start; the
							' day count over 365 is truncated and then increased by one. Example:
							' hired 10/3/2018 with a period starting 1/3/2024 counts to 1/1/2024,
							' about 5.8 years, which becomes 6.
							Antiguedad = DateDiff(DateInterval.Day, fAntiguedad, mPERIODO.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365
							Antiguedad = Decimal.Truncate(Antiguedad)
							Antiguedad = Antiguedad + 1
							' FACTOR DE INTEGRACION
							Tabla = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
							' When no row matches, days and percentage stay zero, and the premium
							' is zero.
							If Tabla.Length > 0 Then
								Dias = Tabla(0).Item("dias_vacaciones")
								Prima = Tabla(0).Item("porcentaje_prima")
							End If
							.Item("21").Total = Dias * mTRABAJADOR.SueldoDiario * (Prima / 100)
							.Item("21").Cap1 = Dias
							If Not oCONCEPTOSANUALES Is Nothing Then
								oCONCEPTO = oCONCEPTOSANUALES.Item("EX21")
								If mPERIODO.IsAnioInicio Then
									UMANeta = UMA
								Else
									If UMA.ToString.Trim = oCONCEPTO.AcumuladoAnual.ToString.Trim Then
										UMANeta = 0
									Else
										UMANeta = UMA - oCONCEPTO.AcumuladoAnual
									End If
								End If
								If UMANeta < 0 Then
									UMANeta = 0
								End If
								If UMANeta > .Item("21").Total Then
									.Item("EX21").Total = .Item("21").Total
									.Item("21").Exento = .Item("21").Total
									.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
								ElseIf UMANeta > 0 Then
									.Item("EX21").Total = UMANeta
									.Item("21").Exento = UMANeta
									.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
								ElseIf UMANeta = 0 Then
									.Item("EX21").Total = 0
									.Item("21").Exento = 0
									.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
								End If
							Else
								If .Item("21").Total > UMA Then
									.Item("EX21").Total = UMA
									.Item("PGR1").Total += (.Item("21").Total - UMA)
									.Item("21").Exento = UMA
									.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
								Else
									.Item("EX21").Total = .Item("21").Total
									.Item("21").Exento = .Item("21").Total
									.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
								End If
							End If
						End If
						.Item("EXEN").Total += .Item("EX21").Total
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Captured vacation premium. It is worked out when captured or when Cap3 is set: Cap1 days
	''' times the wage times a Cap2 percentage when both are nonzero, otherwise Cap3 as the amount.
	''' The annual allowance follows the other variants, but without the text-equality test.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			With mTRABAJADOR
				With mPERIODO
					Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
					With oCONCEPTOS

						' datos vacaciones
						Dim oCONCEPTO As CLS_CONCEPTO
						Dim UMA As Double
						Dim UMANeta As Double
						UMA = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
						If oCONCEPTOS.Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
							If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
								.Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
							Else
								.Item("21").Total = .Item("21").Cap3
							End If
						End If
						If Not oCONCEPTOSANUALES Is Nothing Then
							oCONCEPTO = oCONCEPTOSANUALES.Item("EX21")
							If mPERIODO.IsAnioInicio() Then
								UMANeta = UMA
							Else
								UMANeta = UMA - oCONCEPTO.AcumuladoAnual
							End If
							If UMANeta < 0 Then
								UMANeta = 0
							End If
							If UMANeta > .Item("21").Total Then
								.Item("EX21").Total = .Item("21").Total
								.Item("21").Exento = .Item("21").Total
								.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
							Else
								.Item("EX21").Total = UMANeta
								.Item("21").Exento = UMANeta
								.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
							End If
						Else
							If UMA > .Item("21").Total Then
								.Item("EX21").Total = .Item("21").Total
								.Item("21").Exento = .Item("21").Total
								.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
							Else
								.Item("EX21").Total = UMA
								.Item("21").Exento = UMA
								.Item("21").Gravado = .Item("21").Total - .Item("21").Exento
							End If
						End If
						.Item("EXEN").Total += .Item("EX21").Total
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Productivity award. A captured Cap1 is the amount; otherwise Total is kept. It is fully
	''' taxed.
	''' </summary>
	Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("22").Capturado Then
					.Item("22").Total = .Item("22").Cap1
				End If
				.Item("22").Exento = 0
				.Item("22").Gravado = .Item("22").Total - .Item("22").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Other earnings. A captured Cap1 is the amount; otherwise Total is kept. It is fully taxed.
	''' </summary>
	Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("29").Capturado Then
					.Item("29").Total = .Item("29").Cap1
				End If
				.Item("29").Exento = 0
				.Item("29").Gravado = .Item("29").Total - .Item("29").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
		End Try
	End Function
#End Region

End Class
