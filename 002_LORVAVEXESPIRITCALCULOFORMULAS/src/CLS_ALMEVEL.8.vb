' Payroll deduction formulas and absence-day counters that each read one worker, one period and a
' collection of concepts keyed by code, then write results back into that collection's Total and
' sometimes Cap fields. When a concept is marked Capturado, its manually entered Cap1 to Cap3
' values usually take precedence over any calculated value. Several formulas read Totals that
' other concepts have already produced, such as PERC, DVIG, DAUS, 56, TOTA, CHEQ and DEDU, so
' those concepts must be evaluated first. Every function catches its own exceptions, shows the
' message in a MessageBox and returns no value, so any writes made before the failure stay in the
' collection.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ALMEVEL : Implements I_FORMULARIO

	Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		'Con este concepto se realiza el descuento de la comida de los empleados.
		Try
			' Total is reset first, so the result is zero whenever neither the captured branch nor
			' the discount conditions apply.
			With mCONCEPTOS
				Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
				Dim mPERIODOc As CLS_PERIODO = mPERIODO
				Dim smin As Double = gPARAMS02.SalarioMinimoDf
				Dim sdiminreal As Double = smin * 2 * 1.2
				Dim sdiasMes As Integer
				Dim diasmes As Integer
				Dim uso_comedor As String = ""
				Dim diasx As Double

				.Item("59").Total = 0
				If .Item("59").Capturado Then
					' When the deduction is captured, Cap1 is taken as a direct amount and Cap2 as
					' a number of meals priced at gPARAMS02.Alimentos. Cap1 wins when both are
					' set.
					If .Item("59").Cap1 <> 0 Then
						.Item("59").Total = .Item("59").Cap1
					ElseIf .Item("59").Cap2 <> 0 Then
						.Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
					Else
						.Item("59").Total = 0
					End If
				Else
					uso_comedor = ""
					' The month length comes from the period's start date. It is only used to
					' detect February for the extra adjustment below.
					diasmes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
					' In February, a month-end fortnight is short, so confianza workers lose two
					' or one extra billable days, depending on whether the month has 28 or 29
					' days. This applies only when PagoConfianza is on.
					sdiasMes = 0
					''28 febrero
					If diasmes = 28 And Mid(mPERIODOc.Categoria, 1, 1) = "Q" And mPERIODOc.IsMesFin And Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
						sdiasMes = 2
					End If
					''29 febrero
					If diasmes = 29 And Mid(mPERIODOc.Categoria, 1, 1) = "Q" And mPERIODOc.IsMesFin And Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
						sdiasMes = 1
					End If
					' Single quotes in the worker key are doubled so the key stays a valid literal
					' in the DataTable filter. Only the first matching row is read.
					Dim dtDATOsEXTRASx As System.Data.DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADORc.Clave.Trim.Replace("'", "''") & "'")
					If dtDATOsEXTRASx.Length > 0 Then
						' A null uso_comedor becomes an empty string, which does not start with
						' "N", so the worker is still charged.
						uso_comedor = IIf(Not IsDBNull(dtDATOsEXTRASx(0)("uso_comedor")), dtDATOsEXTRASx(0)("uso_comedor"), "")
					End If
					' The discount requires the global switch, a positive PERC total, and a
					' uso_comedor value that does not start with N (case-insensitive).
					If gPARAMS02.DescuentoComedor And .Item("PERC").Total > 0 And Mid(uso_comedor.Trim.ToUpper, 1, 1) <> "N" Then
						' Days charged are DVIG + DPEND + SEPD minus DAUS, floored at zero. Then
						' one day is removed for weekly periods, or 2 plus sdiasMes for
						' fortnightly periods. Example: 15 + 0 + 0 − 1 = 14, fortnightly in a
						' 28-day February at month end gives 14 − 4 = 10 meals.
						diasx = .Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total
						diasx = diasx - .Item("DAUS").Total
						' The floor is applied before the period-type subtraction, so diasx can
						' still end up negative. Cap3 then records that negative count while Total
						' stays 0.
						diasx = IIf(diasx < 0, 0, diasx)
						If Mid(mPERIODOc.Categoria, 1, 1) = "S" Then
							diasx = diasx - 1
						End If
						If Mid(mPERIODOc.Categoria, 1, 1) = "Q" Then
							diasx = diasx - (2 + sdiasMes)
						End If
						.Item("59").Cap3 = diasx
						.Item("59").Total = IIf(diasx > 0, gPARAMS02.Alimentos * diasx, 0)
					End If

				End If
			End With

		Catch ex As Exception
			MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
		End Try
	End Function

	Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				' Total is zeroed first, so the result is non-zero only when the concept is
				' captured and Cap1 holds the amount.
				.Item("60A").Total = 0
				If .Item("60A").Capturado Then
					If .Item("60A").Cap1 <> 0 Then .Item("60A").Total = .Item("60A").Cap1 Else .Item("60A").Total = 0
				Else
				End If

			End With
		Catch ex As Exception
			MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
		End Try
	End Function

	Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
			With mCONCEPTOS
				' Computed whether or not the concept is captured. Cap1 counts days of salary and
				' Cap2 adds a fixed amount, e.g. 300 × 2 + 50 = 650.
				.Item("61").Total = mTRABAJADORc.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
			End With
		Catch ex As Exception
			MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
		End Try
	End Function

	Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				' The first non-zero capture among Cap1, Cap2 and Cap3 becomes Total. If all three
				' are zero, Total keeps whatever value it already had.
				If (.Item("65").Cap1 <> 0) Then
					.Item("65").Total = .Item("65").Cap1
				ElseIf (.Item("65").Cap2 <> 0) Then
					.Item("65").Total = .Item("65").Cap2
				ElseIf (.Item("65").Cap3 <> 0) Then
					.Item("65").Total = .Item("65").Cap3
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
		End Try
	End Function

	Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
		Try
			With mCONCEPTOS
				' Only a captured concept is touched. Otherwise Total is left as it came in.
				If .Item("65A").Capturado Then
					If .Item("65A").Cap1 <> 0 Then
						.Item("65A").Total = .Item("65A").Cap1
					Else
						.Item("65A").Total = 0
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
		End Try
	End Function

	Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				' Same shape as the advance formula: Cap1 days at the daily salary plus a fixed
				' Cap2 amount, computed regardless of Capturado.
				.Item("65B").Total = (.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("65B").Cap2
			End With
		Catch ex As Exception
			MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
		End Try
	End Function

	Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				' The captured amount is copied straight into Total, with no Capturado check.
				.Item("65C").Total = .Item("65C").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
		End Try
	End Function

	Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				.Item("65E").Total = .Item("65E").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
		End Try
	End Function

	Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
		'Con esta variable obtengo el Seguro de Vivienda de los trabajadores.
		'Si el seguro es bimestral sencillamente se lo damos cubierto en ese bimestre ya que los quincenales estan abonados
		Try
			' The housing insurance is charged only when concept 56 already has a non-zero Total,
			' so 56 must be calculated before this function.
			Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
			Dim mPERIODOc As CLS_PERIODO = mPERIODO
			With mCONCEPTOS
				Dim conceptosMANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
				If .Item("56").Total <> 0 Then
					If .Item("66").Capturado Then
						' Captured values are tried in order Cap1, Cap2, Cap3. If all are zero,
						' the final branch assigns Cap1, which is zero.
						If .Item("66").Cap1 <> 0 Then
							.Item("66").Total = .Item("66").Cap1
						ElseIf .Item("66").Cap2 <> 0 Then
							.Item("66").Total = .Item("66").Cap2
						ElseIf .Item("66").Cap3 <> 0 Then
							.Item("66").Total = .Item("66").Cap3
						Else
							.Item("66").Total = .Item("66").Cap1
						End If
					Else
						' AcumuladoBimestral comes from the separate mANUALES collection. No more
						' is charged once the bimonthly amount reaches the policy value.
						If conceptosMANUAL.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
							' At the start of a bimonthly period the full policy amount is
							' charged. In every other period, including the end, only the
							' shortfall is charged. Example: policy 20, accumulated 12 gives a
							' charge of 8.
							If mPERIODOc.IsBimestreFin Then
								.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - conceptosMANUAL.Item("66").AcumuladoBimestral
							ElseIf mPERIODOc.IsBimestreInicio Then
								.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
							Else
								.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - conceptosMANUAL.Item("66").AcumuladoBimestral
							End If
						Else
							.Item("66").Total = 0
						End If
					End If
				Else
					.Item("66").Total = 0
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
		End Try
	End Function

	Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				' A captured Cap1 becomes Total. An uncaptured concept is left untouched.
				If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
		End Try
	End Function

	Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
		End Try
	End Function

	Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
				' Cap1 is hours not worked, priced at one eighth of the daily salary, e.g. 400 / 8
				' × 3 = 150. A non-zero Cap2 is applied afterwards and replaces that result with a
				' fixed amount.
				.Item("77").Total = 0
				If .Item("77").Capturado Then
					If .Item("77").Cap1 <> 0 Then .Item("77").Total = (mTRABAJADORc.SueldoDiario / 8) * .Item("77").Cap1
					If .Item("77").Cap2 <> 0 Then .Item("77").Total = .Item("77").Cap2
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
		End Try
	End Function

	Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
		End Try
	End Function

	Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
		End Try
	End Function

	Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
				Dim mPERIODOc As CLS_PERIODO = mPERIODO
				Dim sobregiroNomina As Double

				' The overdraft is looked up by worker key, the period's current sequence and the
				' period key. It is kept in Cap1 as well as Total.
				.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADORc.Clave.Trim, mPERIODOc.SecuenciaActual, mPERIODOc.Clave)
				.Item("99").Total = .Item("99").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
		End Try
	End Function

	Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			With mCONCEPTOS
				Dim total As Integer
				' Cash payments adjust TOTA and all other payment types adjust CHEQ. In both cases
				' the fraction below one peso, including the previous adjustment carried on the
				' worker, moves into AJUS and is added to DEDU.
				If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
					' Example: TOTA 1234.56 plus AJUSTE_anterior 0.30 gives 1234.86. Truncation
					' leaves 1234, so AJUS is 0.86, TOTA becomes 1234 and DEDU grows by 0.86.
					total = Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
					.Item("AJUS").Total = (.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - total
					.Item("TOTA").Total = total
					.Item("DEDU").Total += .Item("AJUS").Total
				Else
					total = Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
					.Item("AJUS").Total = (.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - total
					.Item("CHEQ").Total = total
					.Item("DEDU").Total += .Item("AJUS").Total
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
		End Try
	End Function

	Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim total As Double
			Dim redon As Double
			With mCONCEPTOS
				' Rounding applies only to cash payments. Other payment types leave REDO, TOTA and
				' DEDU unchanged.
				If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
					' Math.Round with no mode rounds halves to the even integer. Example: 1234.60
					' becomes 1235, so REDO is −0.40 and DEDU decreases by 0.40. A value of
					' 1234.50 becomes 1234, giving REDO 0.50.
					total = Math.Round(.Item("TOTA").Total, 0)
					redon = (.Item("TOTA").Total - total)
					redon = Math.Round(redon, 2)
					.Item("REDO").Total = redon
					.Item("TOTA").Total = total
					.Item("DEDU").Total += .Item("REDO").Total
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
		End Try
	End Function
	Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
			With mCONCEPTOS
				Dim mPERIODOc As CLS_PERIODO = mPERIODO
				Dim dias As Integer = 0
				' A captured Cap1 is used as the day count. Otherwise days are counted only when
				' PagoVigencia is "NO", and Total is left untouched in other cases.
				If .Item("DIASF").Capturado Then
					.Item("DIASF").Total = .Item("DIASF").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then

						'Obtengo las fechas de corte.
						Dim inicio As Date
						Dim final As Date
						' TipoCorteAusentismo "A" counts absences between the period's cut-off
						' dates. Any other value uses the period's own start and end dates.
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							inicio = mPERIODOc.FechaCorteInicial
							final = mPERIODOc.FechaCorteFinal
						Else
							inicio = mPERIODOc.FechaInicial
							final = mPERIODOc.FechaFinal
						End If
						' If the worker's last movement falls inside the range, counting starts
						' from that date, so absences recorded before it are ignored.
						If mTRABAJADORc.FechaUltimoMov >= inicio And mTRABAJADORc.FechaUltimoMov <= final Then
							inicio = mTRABAJADORc.FechaUltimoMov
						End If

						'Consulto las faltas en el rango de fechas.
						Dim str As String = "(cve146='" & mTRABAJADORc.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(final, "dd/MM/yyyy") & "') and (tipo ='F')"
						Dim datos As DataRow() = gdtFALTAS.Select(str)

						' Each matching row of type F counts as one day. For pay type "1" the
						' count is capped at 6, e.g. 8 rows give 6 days.
						dias = datos.Length
						If mTRABAJADORc.ClaveTipoNomina.Trim = "1" And dias > 6 Then
							dias = 6
						End If
						.Item("DIASF").Cap1 = dias
						.Item("DIASF").Total = dias
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
		End Try
	End Function
	Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
			With mCONCEPTOS
				Dim mPERIODOc As CLS_PERIODO = mPERIODO
				Dim dias As Integer = 0
				' Unlike the unjustified-absence count, this count does not depend on
				' PagoVigencia. An uncaptured concept is always recalculated.
				If .Item("DPXP").Capturado Then
					.Item("DPXP").Total = .Item("DPXP").Cap1
				Else

					'Obtengo las fechas de corte.
					Dim inicio As Date
					Dim final As Date
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						inicio = mPERIODOc.FechaCorteInicial
						final = mPERIODOc.FechaCorteFinal
					Else
						inicio = mPERIODOc.FechaInicial
						final = mPERIODOc.FechaFinal
					End If
					If mTRABAJADORc.FechaUltimoMov >= inicio And mTRABAJADORc.FechaUltimoMov <= final Then
						inicio = mTRABAJADORc.FechaUltimoMov
					End If

					'Consulto los permisos de paternidad en el rango de fechas.
					Dim str As String = "(cve146='" & mTRABAJADORc.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(final, "dd/MM/yyyy") & "') and (tipo ='PP')"
					' Rows of type PP are read from gdtAUSENTISMOSc, one day per row, with no
					' upper cap.
					Dim datos As DataRow() = gdtAUSENTISMOSc.Select(str)

					dias = datos.Length

					.Item("DPXP").Cap1 = dias
					.Item("DPXP").Total = dias

				End If

			End With
		Catch ex As Exception
			MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
		End Try
	End Function
	Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
			With mCONCEPTOS
				Dim mPERIODOc As CLS_PERIODO = mPERIODO
				Dim dias As Integer = 0
				If .Item("DINCAP").Capturado Then
					.Item("DINCAP").Total = .Item("DINCAP").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then

						'Obtengo las fechas de corte.
						Dim inicio As Date
						Dim final As Date
						' Incapacity days use their own cut-off setting, TipoCorteIncapacidades,
						' rather than the absence one.
						If gPARAMS02.TipoCorteIncapacidades = "A" Then
							inicio = mPERIODOc.FechaCorteInicial
							final = mPERIODOc.FechaCorteFinal
						Else
							inicio = mPERIODOc.FechaInicial
							final = mPERIODOc.FechaFinal
						End If
						If mTRABAJADORc.FechaUltimoMov >= inicio And mTRABAJADORc.FechaUltimoMov <= final Then
							inicio = mTRABAJADORc.FechaUltimoMov
						End If

						'Consulto las incapacidades en el rango de fechas.
						Dim str As String = "(CLAVE_TRABAJADOR='" & mTRABAJADORc.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(inicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(final, "dd/MM/yyyy") & "') and (tipo ='I')"
						Dim datos As DataRow() = gdtINCAPACIDADES.Select(str)

						dias = datos.Length
						' For pay type "1", six or more incapacity rows are counted as 7 days. For
						' example, 6 rows give 7, while 5 rows stay at 5.
						If mTRABAJADORc.ClaveTipoNomina.Trim = "1" And dias >= 6 Then
							dias = 7
						End If
						.Item("DINCAP").Cap1 = dias
						.Item("DINCAP").Total = dias

					End If
				End If

			End With
		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
		End Try
	End Function

End Class
