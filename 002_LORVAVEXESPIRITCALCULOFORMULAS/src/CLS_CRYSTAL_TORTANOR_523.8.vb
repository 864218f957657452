' Computes derived concept totals for one worker and one period, plus helpers that fill concepts
' from captured values and find the last hiring anniversary. Each c_ function reads worker, period
' and concept data, writes its results into keyed concept Totals, and returns Nothing, so callers
' get results only through the collection. The four provisions look up a row in dbTIPOSINTEGRACION
' by worker type and a seniority count. c_CHEQ_NOMINA_ELECTRONICA2_ reads the PERC and DEDU
' totals, so those are current only if c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ have run
' first. Every routine catches its own exceptions, shows them in a message box and carries on.
Imports Microsoft.VisualBasic

Imports System
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports System.Data

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_TORTANOR_523
	Implements I_FORMULARIO


	Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
				Dim oPERIODO As CLS_PERIODO = mPERIODO

				Dim QCATEGORIA As Integer = IIf(Mid$(oPERIODO.Categoria, 1, 1) = "S", 1, 0)
				' OCHO31 adds one day to the day base only when all five conditions hold: the
				' month of FechaInicial has 31 days, the category starts with Q, the period ends a
				' month, the worker type starts with C, and PagoConfianza is set.
				Dim DiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(oPERIODO.FechaInicial), DateAndTime.Month(oPERIODO.FechaInicial))
				Dim OCHO31 As Integer = 0
				If DiasDelMes = 31 And Mid$(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid$(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
					OCHO31 = 1 'Base semanas antes
				End If
				' DateDiff by year counts calendar-year boundaries, not full years, plus one. A
				' worker hired in December with a period ending the next January gets a difference
				' of 1, so ant is 2.
				Dim ant As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

				Dim DrC() As DataRow
				Dim dias_aguinaldo As Integer
				Dim provision As Double
				' The filter matches the worker type and the seniority count, with antiguedad
				' compared as a quoted literal. Only the first matching row is used.
				DrC = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")

				' If no row matches, provision keeps its default of 0, and AGUI is then set to 0.
				If DrC.Length > 0 Then
					dias_aguinaldo = DrC(0).Item("dias_aguinaldo")
					' This uses floating division. With 15 aguinaldo days, a day base of 15 (DNOM
					' 15, SEPD 0, DPEND 0, OCHO31 0) and SueldoDiario 200, the result is 15/365 *
					' 15 * 200 ≈ 123.29.
					provision = (dias_aguinaldo / 365) * (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DPEND").Total + OCHO31) * mTRABAJADOR.SueldoDiario
				End If

				' The total is overwritten on every call, including the no-match case.
				.Item("AGUI").Total = provision
			End With

		Catch ex As Exception
			' The error is only shown. AGUI keeps whatever value it had before the failure.
			MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
		End Try

		' The function has no declared return type and always returns Nothing. Its result lives in
		' the concept collection.
		Return Nothing
	End Function



	''' <summary>
	''' This follows the same steps as the aguinaldo provision, but takes dias_vacaciones from the
	''' seniority row and writes PVAC.
	''' </summary>
	Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
				Dim oPERIODO As CLS_PERIODO = mPERIODO

				Dim QCATEGORIA As Integer = IIf(Mid$(oPERIODO.Categoria, 1, 1) = "S", 1, 0)
				Dim DiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(oPERIODO.FechaInicial), DateAndTime.Month(oPERIODO.FechaInicial))
				Dim OCHO31 As Integer = 0
				If DiasDelMes = 31 And Mid$(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid$(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
					OCHO31 = 1 'Base semanas antes
				End If
				Dim ant As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
				Dim DrC() As DataRow
				Dim dias_vacaciones As Integer
				Dim provision As Double
				DrC = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")

				If DrC.Length > 0 Then
					dias_vacaciones = DrC(0).Item("dias_vacaciones")
					' For example, 6 vacation days with a base of 15 days and SueldoDiario 200
					' gives 6/365 * 15 * 200 ≈ 49.32.
					provision = (dias_vacaciones / 365) * (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DPEND").Total + OCHO31) * mTRABAJADOR.SueldoDiario
				End If

				.Item("PVAC").Total = provision
			End With
		Catch ex As Exception
			MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
		End Try

		Return Nothing
	End Function

	''' <summary>
	''' Computes SAR from the integrated salary over the period's days, plus the OCHO31 day, minus
	''' the days in DAUS. No table lookup is involved.
	''' </summary>
	Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			Dim provision As Double
			Dim faltas As Integer
			With mCONCEPTOS
				Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
				Dim oPERIODO As CLS_PERIODO = mPERIODO

				Dim DiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(oPERIODO.FechaInicial), DateAndTime.Month(oPERIODO.FechaInicial))
				Dim OCHO31 As Integer = 0
				If DiasDelMes = 31 And Mid$(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid$(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
					OCHO31 = 1 'Base semanas antes
				End If

				' DAUS.Total is assigned to an Integer, so a fractional total is rounded before it
				' is subtracted.
				faltas = .Item("DAUS").Total
				' With SueldoIntegrado 300, Dias 15, OCHO31 0 and 2 absences, the result is 300 *
				' 13 * 0.02 = 78.
				provision = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + OCHO31 - faltas) * 0.02

				.Item("SAR").Total = provision
			End With
		Catch ex As Exception
			MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
		End Try

		Return Nothing
	End Function

	''' <summary>
	''' Uses the same seniority row as the vacation provision and also reads porcentaje_prima.
	''' Unlike the other provisions, its day base has no OCHO31 day.
	''' </summary>
	Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			Dim QCATEGORIA As Integer
			Dim DrC() As DataRow
			Dim dias_vacaciones As Integer
			Dim ant As Integer
			Dim provision As Double
			Dim porcentaje_prima As Double

			With mCONCEPTOS
				QCATEGORIA = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
				ant = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
				DrC = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ant & "'")

				If DrC.Length > 0 Then
					dias_vacaciones = DrC(0).Item("dias_vacaciones")
					porcentaje_prima = DrC(0).Item("porcentaje_prima")

					' With 6 vacation days, a base of 15, SueldoDiario 200 and a prima of 25, the
					' result is 6/365 * 15 * 200 * 0.25 ≈ 12.33.
					provision = (dias_vacaciones / 365) * (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
				End If

				.Item("PROPV").Total = provision
			End With
		Catch ex As Exception
			MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
		End Try

		Return Nothing
	End Function

	Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Dim oCONCEPTO As CLS_CONCEPTO
		Dim BUSCAR As String

		Try

			' These three are reset first because the loop below only adds to them.
			mCONCEPTOS.Item("2%SN").Total = 0
			mCONCEPTOS.Item("B2%N").Total = 0
			mCONCEPTOS.Item("BIETU").Total = 0

			For Each oCONCEPTO In mCONCEPTOS
				' The commas on both sides keep a key from matching a longer key in the comma list.
				' For example, ",SUEL," is not found in ",SUELDO," and ",1," not in ",21,".
				BUSCAR = oCONCEPTO.Clave.Trim + ","

				' Spaces are stripped from the configured list before the search. InStr returns a
				' position, and any nonzero position counts as true. A concept also has to be type
				' P, nonzero and marked Totaliza.
				If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & BUSCAR) And oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Total <> 0 And oCONCEPTO.Totaliza Then
					' 2%SN gets the total scaled by the configured rate, while B2%N keeps the
					' unscaled base.
					mCONCEPTOS.Item("2%SN").Total += oCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
					mCONCEPTOS.Item("B2%N").Total += oCONCEPTO.Total
				End If

				' The key and the list are both bounded by commas, so only a whole key adds it to BIETU.
				If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & oCONCEPTO.Clave.Trim & ",") Then
					' No type or Totaliza filter applies here, so any listed concept, a deduction
					' included, adds to BIETU.
					mCONCEPTOS.Item("BIETU").Total += oCONCEPTO.Total
				End If

			Next
		Catch ex As Exception
			MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
		End Try

		Return Nothing
	End Function

	Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oCONCEPTO As CLS_CONCEPTO

		Try
			' PERC and NOGR are zeroed before accumulating. PERC sums type P concepts marked
			' Totaliza.
			mCONCEPTOS.Item("PERC").Total = 0
			mCONCEPTOS.Item("NOGR").Total = 0

			For Each oCONCEPTO In mCONCEPTOS
				If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Totaliza Then
					mCONCEPTOS.Item("PERC").Total += oCONCEPTO.Total
				End If

				' NOGR sums type P concepts of class AJUSTE whether or not they are marked
				' Totaliza.
				If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
					mCONCEPTOS.Item("NOGR").Total += oCONCEPTO.Total
				End If

			Next
		Catch ex As Exception
			MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
		End Try

		Return Nothing
	End Function

	Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oCONCEPTO As CLS_CONCEPTO

		Try
			mCONCEPTOS.Item("DEDU").Total = 0
			For Each oCONCEPTO In mCONCEPTOS
				' DEDU sums type D concepts marked Totaliza, after being zeroed first.
				If oCONCEPTO.TipoConcepto.Trim = "D" And oCONCEPTO.Totaliza Then
					mCONCEPTOS.Item("DEDU").Total += oCONCEPTO.Total
				End If
			Next
		Catch ex As Exception
			MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
		End Try

		Return Nothing
	End Function

	Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
				Dim oPERIODO As CLS_PERIODO = mPERIODO

				Dim QNETO As Double
				Dim IDSobreGiro As Integer
				' The net is PERC minus DEDU, so both must already hold this run's values.
				QNETO = .Item("PERC").Total - .Item("DEDU").Total

				' The overdraft is recorded and SGIRO is set only when deductions are nonzero. For
				' example, PERC 1000 and DEDU 1200 give QNETO -200 and SGIRO 200.
				If .Item("DEDU").Total <> 0 Then
					IDSobreGiro = CLS_CONCEPTO.CreaSobreGiro(oTRABAJADOR.Clave.Trim, oPERIODO.SecuenciaActual, QNETO, oPERIODO.Clave.Trim)
					If QNETO < 0 Then
						Dim SGIRO As Double = QNETO * (-1)
						.Item("SGIRO").Total = SGIRO
					Else
						.Item("SGIRO").Total = 0
					End If
				End If

				' A captured SGIRO replaces the computed one with Cap1.
				If .Item("SGIRO").Capturado Then
					.Item("SGIRO").Total = .Item("SGIRO").Cap1
				End If

				' All three payment outputs are zeroed so that only the one matching TipoPago
				' holds the net. An unrecognised payment type leaves all three at 0. A negative
				' net is written as is.
				.Item("CHEQ").Total = 0
				.Item("TOTA").Total = 0
				.Item("TARJ").Total = 0

				If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
					.Item("TARJ").Total = QNETO
				ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
					.Item("CHEQ").Total = QNETO
				ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
					.Item("TOTA").Total = QNETO
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
		End Try

		Return Nothing
	End Function

	''' <summary>
	''' Zeroes the three payment outputs so that no amount is paid for this worker.
	''' </summary>
	Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			mCONCEPTOS.Item("CHEQ").Total = 0
			mCONCEPTOS.Item("TOTA").Total = 0
			mCONCEPTOS.Item("TARJ").Total = 0
		Catch ex As Exception
			MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
		End Try

		Return Nothing
	End Function


	''' <summary>
	''' Adds the taxable part (Total minus Exento) of one concept into PGR1, PGR2 or PGR3, chosen by
	''' its Reglamento value of 80, 86 or 79. Any other value adds nothing. The targets only
	''' accumulate, so the caller must reset them.
	''' </summary>
	Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			With mCONCEPTOS
				Select Case mCONCEPTO.Reglamento
					Case 80
						.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
					Case 86
						.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
					Case 79
						.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
				End Select
			End With
		Catch ex As Exception
			MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
		End Try
	End Sub

	Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
		Dim oCONCEPTO As CLS_CONCEPTO
		Try
			For Each oCONCEPTO In mCONCEPTOS
				' Only perception concepts whose Total is still 0 are touched, so totals already
				' computed are kept.
				If oCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And oCONCEPTO.Total = 0 Then
					' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if
					' all three are zero.
					If oCONCEPTO.Capturado Then
						If oCONCEPTO.Cap1 <> 0 Then
							oCONCEPTO.Total = oCONCEPTO.Cap1
						ElseIf oCONCEPTO.Cap2 <> 0 Then
							oCONCEPTO.Total = oCONCEPTO.Cap2
						ElseIf oCONCEPTO.Cap3 <> 0 Then
							oCONCEPTO.Total = oCONCEPTO.Cap3
						Else
							oCONCEPTO.Total = 0
						End If
					End If
					oCONCEPTO.Exento = 0
					' Gravado equals Total only when ClaseCon is exactly "NORMAL". There is no
					' Trim here, unlike the other class checks.
					oCONCEPTO.Gravado = IIf(oCONCEPTO.ClaseCon = "NORMAL", oCONCEPTO.Total, 0)
				End If

			Next

		Catch ex As Exception
			MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
		End Try
	End Sub

	Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
		Dim oCONCEPTO As CLS_CONCEPTO
		Try
			For Each oCONCEPTO In mCONCEPTOS
				' Every deduction is processed, whatever its current Total.
				If oCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
					' A captured value takes precedence, with the same Cap1, Cap2, Cap3 order as
					' for perceptions. Only when nothing is captured are balances applied, and
					' only if AplicaSaldos is set and the concept manages a balance.
					If oCONCEPTO.Capturado Then
						If oCONCEPTO.Cap1 <> 0 Then
							oCONCEPTO.Total = oCONCEPTO.Cap1
						ElseIf oCONCEPTO.Cap2 <> 0 Then
							oCONCEPTO.Total = oCONCEPTO.Cap2
						ElseIf oCONCEPTO.Cap3 <> 0 Then
							oCONCEPTO.Total = oCONCEPTO.Cap3
						Else
							oCONCEPTO.Total = 0
						End If
					Else
						If AplicaSaldos Then
							If oCONCEPTO.IsManejaSaldo Then
								Call MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion)
							End If
						End If
					End If

					' Deductions always end with Exento and Gravado both at 0.
					oCONCEPTO.Exento = 0
					oCONCEPTO.Gravado = 0
				End If

			Next

		Catch ex As Exception
			MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Returns the most recent anniversary of FechaIngreso that is strictly before today. A 29
	''' February hiring date becomes the 28th in a year that is not a leap year.
	''' </summary>
	Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
		Dim Dias As Integer
		Dim Mes As Integer = Month(FechaIngreso)
		Dim Dia As Integer = DateAndTime.Day(FechaIngreso)
		Dim sFecha As String
		Dim dFecha As Date

		If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year) Then
			' The string is day/month/year and is parsed with that exact format, whatever the
			' current culture.
			sFecha = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
		Else
			sFecha = CStr(Dia) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
		End If

		dFecha = DateTime.ParseExact(sFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
		' DateDiff by day counts day boundaries, so an anniversary falling today gives 0.
		Dias = DateDiff(DateInterval.Day, dFecha, Date.Now)

		' A result of 0 or less means this year's anniversary is today or later, so the
		' anniversary from the previous year is returned instead.
		If Dias > 0 Then
			Return dFecha
		Else
			' The leap-year check is repeated for the previous year, because that year may differ
			' from the current one.
			If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year - 1) Then
				sFecha = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
			Else
				sFecha = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
			End If
			Return DateTime.ParseExact(sFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
		End If

	End Function

End Class
