' Works out a worker's net withholding for one payroll period from its taxable amount "PGR1" and
' writes the results back into the period's concept collection. There are four variants:
' month-adjusted, projection with remaining days at daily salary, projection prorated over
' remaining calendar days, and fixed projection days. Each reads current totals from mCONCEPTOS
' and month-to-date figures from mANUALES.AcumuladoMensual. Each looks up rows from tables 113,
' 114 and 115, and stores "IMP1", "CRED" and sometimes "SUBS". It then splits IMP1 minus CRED into
' "51" when positive or "51A" when negative. Captured values Cap1/Cap2/Cap3 can replace computed
' ones, and errors appear in a message box tagged with the worker's Clave; the functions return
' Nothing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.ESPIRIT_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CLS_TABLAS_IMPUESTOS

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS


Partial Public Class CLS_IXBEFEN : Implements I_FORMULARIO


	''' <summary>
	''' Month-adjusted variant: scales this period's taxable amount to a month, or uses real month
	''' totals when the month is closing or its days are exceeded, then prorates the month's figures
	''' back to this period's days.
	''' </summary>
	Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

		Try

			Dim vTRABAJADOR As CLS_TRABAJADORc
			Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim vANUALES As CLS_COLLECTION_CONCEPTOS
			Dim vPERIODO As CLS_PERIODO

			vTRABAJADOR = mTRABAJADOR
			vCONCEPTOS = mCONCEPTOS
			vPERIODO = mPERIODO
			vANUALES = mANUALES


			Dim vDiasMensuales As Integer
			Dim vDiasMensuales_Real As Integer
			Dim vDiasProyeccion As Double


			Dim vDIAS_LABORADOS As Double
			Dim vDIAS_LABORADOS_Y_ACUM As Double
			Dim vDIAS_LABORADOS_ACUM_Y_AGUINALDO As Double

			Dim vBaseGravable_E As Double

			Dim vSeDeduce As Double
			Dim vBaseGravable_Q As Double
			Dim vImpuesto As Double
			Dim vImpuestoEpacial As Double

			Dim vTablaImpuestos_113 As CLS_TABLAS_IMPUESTOS
			Dim vTablaImpuestos_114 As CLS_TABLAS_IMPUESTOS
			Dim vTablaImpuestos_115 As CLS_TABLAS_IMPUESTOS

			Dim vLimiteInferior As Double
			Dim vCuotaFija As Double
			Dim vExcedente As Double

			'Variables para el Subsidio
			Dim vSubsidioApliar As Double
			Dim vSubsidio As Double

			'Imss
			Dim vImss As Double

			Dim vDiasPagadosTrab As Integer
			Dim vDIAS_LABORADOS2 As Double

			Dim vDiasPorMes As Integer

			Dim vCuotaFijaSubs As Double



			vDiasProyeccion = gPARAMS02.DiasProyecta

			vDiasMensuales_Real = vPERIODO.Dias
			' Month length in days depends on the first letter of Categoria: "S" gives 7 per
			' sequence, anything else 15, e.g. 4 sequences give 28 and 2 give 30.
			vDiasMensuales = IIf(Mid(vPERIODO.Categoria, 1, 1) = "S", 7 * vPERIODO.SecuenciasMes, 15 * vPERIODO.SecuenciasMes)

			If Mid(vPERIODO.Categoria, 1, 1) = "S" Then
				vDiasMensuales_Real += 1
			End If

			vDIAS_LABORADOS = vCONCEPTOS.Item("DVIG").Total + vCONCEPTOS.Item("DPEND").Total + vCONCEPTOS.Item("DVAC").Total + vCONCEPTOS.Item("DIASC").Total + vCONCEPTOS.Item("SEPD").Total + vCONCEPTOS.Item("DFXV").Total + vCONCEPTOS.Item("DIASX").Total
			vDIAS_LABORADOS -= vCONCEPTOS.Item("DAUS").Total

			vDIAS_LABORADOS_Y_ACUM = vANUALES.Item("DVIG").AcumuladoMensual + vANUALES.Item("DPEND").AcumuladoMensual + vANUALES.Item("DVAC").AcumuladoMensual + vANUALES.Item("DIASC").AcumuladoMensual + vANUALES.Item("SEPD").AcumuladoMensual + vANUALES.Item("DFXV").AcumuladoMensual + vANUALES.Item("DIASX").AcumuladoMensual
			vDIAS_LABORADOS_Y_ACUM -= vANUALES.Item("DAUS").AcumuladoMensual


			' Combined current plus accumulated days. They are capped at the month length and used
			' only for the month-end proration of a negative balance further down.
			vDIAS_LABORADOS2 = vDIAS_LABORADOS + vDIAS_LABORADOS_Y_ACUM


			If vDIAS_LABORADOS2 > vDiasMensuales Then vDIAS_LABORADOS2 = vDiasMensuales


			If vCONCEPTOS.Item("PGR1").Total > 0 Then

				If vPERIODO.IsMesFin = True Then

					' At month end the base is the real month total (accumulated PGR1 plus this
					' period). If this period has no positive days, the base is 0.
					vBaseGravable_E = IIf(vDIAS_LABORADOS > 0, vANUALES.Item("PGR1").AcumuladoMensual + vCONCEPTOS.Item("PGR1").Total, 0)

				Else
					' Once current plus accumulated days pass the month length, the real month
					' total is used instead of a scaled estimate.
					If vDIAS_LABORADOS + vDIAS_LABORADOS_Y_ACUM > vDiasMensuales Then
						vBaseGravable_E = vCONCEPTOS.Item("PGR1").Total + vANUALES.Item("PGR1").AcumuladoMensual
					Else
						' Otherwise this period's amount is scaled to a full month, e.g. 3000 over
						' 10 days with a 30-day month gives a base of 9000. Zero or negative days
						' give 0.
						vBaseGravable_E = IIf(vDIAS_LABORADOS > 0, vCONCEPTOS.Item("PGR1").Total / vDIAS_LABORADOS * vDiasMensuales, 0)

					End If

				End If


				' The first non-zero of Cap1, Cap2, Cap3 replaces both the PGR1 total and the
				' base, unscaled. Here this does not depend on Capturado.
				If vCONCEPTOS.Item("PGR1").Cap1 <> 0 Then

					vCONCEPTOS.Item("PGR1").Total = vCONCEPTOS.Item("PGR1").Cap1
					vBaseGravable_E = vCONCEPTOS.Item("PGR1").Total

				ElseIf vCONCEPTOS.Item("PGR1").Cap2 <> 0 Then

					vCONCEPTOS.Item("PGR1").Total = vCONCEPTOS.Item("PGR1").Cap2
					vBaseGravable_E = vCONCEPTOS.Item("PGR1").Total

				ElseIf vCONCEPTOS.Item("PGR1").Cap3 <> 0 Then

					vCONCEPTOS.Item("PGR1").Total = vCONCEPTOS.Item("PGR1").Cap3
					vBaseGravable_E = vCONCEPTOS.Item("PGR1").Total

				End If


				' Table 113 provides the rate row for IMP1 and table 115 provides the fixed amount
				' for CRED. The row from table 114 is fetched but not read here.
				vTablaImpuestos_113 = GetTablaImpuestos113(vBaseGravable_E)
				vTablaImpuestos_114 = GetTablaImpuestos114(vBaseGravable_E)
				vTablaImpuestos_115 = GetTablaImpuestos115(vBaseGravable_E)


				vLimiteInferior = vTablaImpuestos_113.LimiteInferior
				vCuotaFija = vTablaImpuestos_113.CuotaFija
				vExcedente = vTablaImpuestos_113.Excedente / 100


				' Progressive formula: (base - LimiteInferior) * Excedente% + CuotaFija. For
				' example, base 9000, limit 8000, Excedente 10 and CuotaFija 500 give 600.
				vImpuestoEpacial = ((vBaseGravable_E - vLimiteInferior) * vExcedente) + vCuotaFija


				vImpuesto = vImpuestoEpacial

				If vPERIODO.IsMesFin = True Then

					' Month-end and exceeded-days cases subtract the IMP1 already charged this
					' month, so only the remaining difference is charged now.
					vImpuesto = vImpuesto - vANUALES.Item("IMP1").AcumuladoMensual

				Else
					If vDIAS_LABORADOS + vDIAS_LABORADOS_Y_ACUM > vDiasMensuales Then
						vImpuesto = vImpuesto - vANUALES.Item("IMP1").AcumuladoMensual
					Else
						' Otherwise the monthly figure is prorated to this period's days, e.g. 600
						' / 30 * 10 = 200.
						vImpuesto = vImpuesto / vDiasMensuales * vDIAS_LABORADOS
					End If

				End If


				vCONCEPTOS.Item("IMP1").Total = vImpuesto

				' A captured IMP1 replaces the computed one only when Capturado is set and a Cap
				' value is non-zero, checked in the order Cap1, Cap2, Cap3.
				If vCONCEPTOS.Item("IMP1").Capturado = True Then

					If vCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
						vCONCEPTOS.Item("IMP1").Total = vCONCEPTOS.Item("IMP1").Cap1

					ElseIf vCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
						vCONCEPTOS.Item("IMP1").Total = vCONCEPTOS.Item("IMP1").Cap2

					ElseIf vCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
						vCONCEPTOS.Item("IMP1").Total = vCONCEPTOS.Item("IMP1").Cap3

					End If

				End If


				vCONCEPTOS.Item("SUBS").Total = 0


				' The CRED amount is CuotaFija from table 115. It follows the same month-end,
				' exceeded-days and proration rules as IMP1.
				vCuotaFijaSubs = vTablaImpuestos_115.CuotaFija
				vSubsidio = vCuotaFijaSubs


				If vPERIODO.IsMesFin = True Then

					vSubsidio = vSubsidio - vANUALES.Item("CRED").AcumuladoMensual

				Else
					If vDIAS_LABORADOS + vDIAS_LABORADOS_Y_ACUM > vDiasMensuales Then
						vSubsidio = vSubsidio - vANUALES.Item("CRED").AcumuladoMensual
					Else
						vSubsidio = vSubsidio / vDiasMensuales * vDIAS_LABORADOS
					End If

				End If


				vCONCEPTOS.Item("CRED").Total = vSubsidio
				' CRED overrides are checked on non-zero Cap values alone, without the Capturado
				' flag used for IMP1.
				If vCONCEPTOS.Item("CRED").Cap1 <> 0 Then

					vCONCEPTOS.Item("CRED").Total = vCONCEPTOS.Item("CRED").Cap1

				ElseIf vCONCEPTOS.Item("CRED").Cap2 <> 0 Then

					vCONCEPTOS.Item("CRED").Total = vCONCEPTOS.Item("CRED").Cap2

				ElseIf vCONCEPTOS.Item("CRED").Cap3 <> 0 Then

					vCONCEPTOS.Item("CRED").Total = vCONCEPTOS.Item("CRED").Cap3

				End If

			Else

				' With no positive PGR1 total, all three amounts are cleared, so the net below is
				' 0.
				vCONCEPTOS.Item("IMP1").Total = 0
				vCONCEPTOS.Item("SUBS").Total = 0
				vCONCEPTOS.Item("CRED").Total = 0

			End If

			' Net withholding, IMP1 minus CRED. When it is exactly zero, neither "51" nor "51A" is
			' written and both keep their earlier totals.
			vImss = vCONCEPTOS.Item("IMP1").Total - vCONCEPTOS.Item("CRED").Total


			If vImss > 0 Then

				vCONCEPTOS.Item("51").Total = vImss
				vCONCEPTOS.Item("51A").Total = 0

			ElseIf vImss < 0 Then

				vCONCEPTOS.Item("51").Total = 0

				If vPERIODO.IsMesFin = True Then

					vSubsidio = vSubsidio / vDiasMensuales * vDIAS_LABORADOS2 - vANUALES.Item("CRED").AcumuladoMensual
					' At month end a negative net is prorated by the capped combined days over the
					' month length, e.g. -300 with 24 of 30 days gives -240.
					vImss = vImss / vDiasMensuales * vDIAS_LABORADOS2

				End If

				vCONCEPTOS.Item("51A").Total = vImss


			End If


			' A captured "51" clears "51A". Because the "51A" block runs after it, a captured
			' "51A" wins if both are captured, and it clears "51".
			If vCONCEPTOS.Item("51").Capturado = True Then

				vCONCEPTOS.Item("51A").Total = 0

				If vCONCEPTOS.Item("51").Cap1 <> 0 Then
					vCONCEPTOS.Item("51").Total = vCONCEPTOS.Item("51").Cap1

				ElseIf vCONCEPTOS.Item("51").Cap2 <> 0 Then
					vCONCEPTOS.Item("51").Total = vCONCEPTOS.Item("51").Cap2

				ElseIf vCONCEPTOS.Item("51").Cap3 <> 0 Then
					vCONCEPTOS.Item("51").Total = vCONCEPTOS.Item("51").Cap3

				End If

			End If


			If vCONCEPTOS.Item("51A").Capturado = True Then

				vCONCEPTOS.Item("51").Total = 0

				If vCONCEPTOS.Item("51A").Cap1 <> 0 Then
					vCONCEPTOS.Item("51A").Total = vCONCEPTOS.Item("51A").Cap1

				ElseIf vCONCEPTOS.Item("51A").Cap2 <> 0 Then
					vCONCEPTOS.Item("51A").Total = vCONCEPTOS.Item("51A").Cap2

				ElseIf vCONCEPTOS.Item("51A").Cap3 <> 0 Then
					vCONCEPTOS.Item("51A").Total = vCONCEPTOS.Item("51A").Cap3

				End If

			End If

		Catch ex As Exception
			MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

		End Try

	End Function


	''' <summary>
	''' Projection variant: estimates the month's taxable amount as current PGR1 plus accumulated
	''' PGR1 plus daily salary times the days still to come. Tax and CRED are charged as the
	''' difference from what was already accumulated.
	''' </summary>
	Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

		Try

			Dim vTRABAJADOR As CLS_TRABAJADORc
			Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim vANUALES As CLS_COLLECTION_CONCEPTOS
			Dim vPERIODO As CLS_PERIODO

			vTRABAJADOR = mTRABAJADOR
			vCONCEPTOS = mCONCEPTOS
			vPERIODO = mPERIODO
			vANUALES = mANUALES

			Dim vBaseGravable As Double
			Dim vImpuestoBase As Double
			Dim vImss As Double
			Dim vSubsidio As Double


			Dim vLimiteInferior As Double
			Dim vCuotaFija As Double
			Dim vExcedente As Double
			Dim vSubsidioDiario As Double
			Dim vCombinacion As Double
			Dim vDiasResto As Double
			Dim vDiaClave As Integer

			Dim TablasImpuestos As CLS_TABLAS_IMPUESTOS
			Dim TablasImpuestosSubs As CLS_TABLAS_IMPUESTOS
			Dim TablasImpuestosSDI As CLS_TABLAS_IMPUESTOS

			Dim vBaseGravableAgui As Double


			Dim vDiasProyeccion As New Integer
			Dim vDIAS_QUEDAN As Integer
			Dim vSemana As Integer
			Dim MontoMensualDiasAguinaldo As Double
			Dim vDIAS_LABORADOS As Integer
			Dim dias_mes As Integer
			Dim dias_laborados As Integer


			' Sequences left in the month, counting the current one; e.g. SecuenciasMes 4 and
			' SecuenciaActual 2 give 3. Values of 0 or less are raised to 1.
			Dim vSecuenciasFunciona As Integer = vPERIODO.SecuenciasMes - vPERIODO.SecuenciaActual + 1


			dias_laborados = vCONCEPTOS("DVIG").Total + vCONCEPTOS("SEPD").Total + vCONCEPTOS("DVAC").Total
			dias_mes = dias_laborados + vANUALES.Item("DVIG").AcumuladoMensual + vANUALES.Item("SEPD").AcumuladoMensual + vANUALES.Item("DVAC").AcumuladoMensual

			If vSecuenciasFunciona <= 0 Then
				vSecuenciasFunciona = 1
			End If

			' Period length is 7 for Categoria "SEMANAL" and 15 otherwise. TipoNomina "6" uses
			' this period's worked days instead.
			If vPERIODO.TipoNomina.ToString.Trim <> "6" Then
				vSemana = IIf(vPERIODO.Categoria = "SEMANAL", 7, 15)
			Else
				vSemana = dias_laborados
			End If

			' Days after this period: remaining sequences times period length, minus the current
			' period. For example, 3 * 7 - 7 = 14. At month end the value is 0.
			vDIAS_QUEDAN = IIf(vPERIODO.IsMesFin = True, 0, vSecuenciasFunciona * vSemana)

			If vDIAS_QUEDAN > 0 Then
				vDIAS_QUEDAN -= vSemana
			End If

			' Full month length in days, used as the divisor for the month-end prorations of "51"
			' and "51A".
			vDIAS_LABORADOS = vPERIODO.SecuenciasMes * IIf(vPERIODO.Categoria = "SEMANAL", 7, 15)


			' A captured PGR1 takes Cap1 only, even when it is zero, and that value is used as the
			' base without projection.
			If vCONCEPTOS.Item("PGR1").Capturado Then

				vCONCEPTOS.Item("PGR1").Total = vCONCEPTOS.Item("PGR1").Cap1
				vBaseGravable = vCONCEPTOS("PGR1").Total

			Else

				' Projected base, e.g. 2000 now, 4000 accumulated and 14 days at 150 give 8100.
				vBaseGravable = vCONCEPTOS("PGR1").Total + vANUALES.Item("PGR1").AcumuladoMensual + vTRABAJADOR.SueldoDiario * vDIAS_QUEDAN


			End If

			' The check reads PGR1 after any capture, so a captured zero clears the amounts.
			If vCONCEPTOS("PGR1").Total > 0 Then

				TablasImpuestos = GetTablaImpuestos113(vBaseGravable)
				TablasImpuestosSubs = GetTablaImpuestos114(vBaseGravable)
				TablasImpuestosSDI = GetTablaImpuestos115(vBaseGravable)

				If vCONCEPTOS("IMP1").Capturado Then

					vCONCEPTOS("IMP1").Total = vCONCEPTOS("IMP1").Cap1

				Else

					vLimiteInferior = TablasImpuestos.LimiteInferior
					vCuotaFija = TablasImpuestos.CuotaFija
					vExcedente = TablasImpuestos.Excedente / 100

					vImpuestoBase = ((vBaseGravable - vLimiteInferior) * vExcedente) + vCuotaFija
					' IMP1 is the projected month tax minus the IMP1 already accumulated this
					' month. A captured IMP1 takes Cap1 directly.
					vCONCEPTOS("IMP1").Total = vImpuestoBase - vANUALES("IMP1").AcumuladoMensual


				End If

				If vCONCEPTOS("CRED").Capturado Then

					vCONCEPTOS("CRED").Total = vCONCEPTOS("CRED").Cap1

				Else

					vCuotaFija = TablasImpuestosSDI.CuotaFija
					' CRED is table 115's CuotaFija minus the CRED already accumulated.
					vCONCEPTOS("CRED").Total = vCuotaFija - vANUALES("CRED").AcumuladoMensual


				End If


			Else
				vCONCEPTOS("IMP1").Total = 0
				vCONCEPTOS("CRED").Total = 0
				vCONCEPTOS("SUBS").Total = 0

			End If

			vImss = vCONCEPTOS("IMP1").Total - vCONCEPTOS("CRED").Total

			If vImss > 0 Then


				If vPERIODO.IsMesFin = False Then
					' Before month end, a positive net is reduced by the accumulated "51A" and not
					' prorated.
					vCONCEPTOS.Item("51").Total = vImss - vANUALES("51A").AcumuladoMensual
				Else
					' At month end it is prorated by (month days so far - DAUS) over the full
					' month length, e.g. 600 * (26 - 2) / 28 ≈ 514.29.
					vCONCEPTOS.Item("51").Total = (vImss - vANUALES("51A").AcumuladoMensual) / vDIAS_LABORADOS * (dias_mes - vCONCEPTOS("DAUS").Total)
				End If

				vCONCEPTOS("51A").Total = 0


			ElseIf vImss < 0 Then

				If vPERIODO.IsMesFin = False Then
					If vPERIODO.TipoNomina.ToString.Trim <> "6" Then
						vCONCEPTOS("51A").Total = vImss
					Else
						' For TipoNomina "6" before month end, a negative net keeps only the share
						' of days not in DAUS, e.g. -200 * (10 - 2) / 10 = -160.
						vCONCEPTOS("51A").Total = vImss / dias_laborados * (dias_laborados - vCONCEPTOS("DAUS").Total)
					End If
				Else
					vCONCEPTOS("51A").Total = vImss / vDIAS_LABORADOS * (dias_mes - vCONCEPTOS("DAUS").Total)
				End If

				vCONCEPTOS("51").Total = 0

			End If


			' The override order is Cap1, Cap2, Cap3. A captured "51" clears "51A", and the later
			' "51A" block clears "51" when "51A" is captured.
			If vCONCEPTOS("51").Capturado Then

				If vCONCEPTOS("51").Cap1 <> 0 Then
					vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap1

				ElseIf vCONCEPTOS("51").Cap2 <> 0 Then
					vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap2

				ElseIf vCONCEPTOS("51").Cap3 <> 0 Then
					vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap3

				End If

				vCONCEPTOS("51A").Total = 0
			End If

			If vCONCEPTOS("51A").Capturado Then


				If vCONCEPTOS("51A").Cap1 <> 0 Then
					vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap1

				ElseIf vCONCEPTOS("51A").Cap2 <> 0 Then
					vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap2

				ElseIf vCONCEPTOS("51A").Cap3 <> 0 Then
					vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap3

				End If
				vCONCEPTOS("51").Total = 0

			End If

		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Variant that spreads the month's projected figures over the calendar days still open in the
	''' month. In this variant a negative net survives only at month end.
	''' </summary>
	Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

		Try

			Dim vTRABAJADOR As CLS_TRABAJADORc
			Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim vANUALES As CLS_COLLECTION_CONCEPTOS
			Dim vPERIODO As CLS_PERIODO

			vTRABAJADOR = mTRABAJADOR
			vCONCEPTOS = mCONCEPTOS
			vPERIODO = mPERIODO
			vANUALES = mANUALES


			Dim vBaseGravable As Double
			Dim vImpuestoBase As Double
			Dim vImss As Double
			Dim vSubsidio As Double


			Dim vLimiteInferior As Double
			Dim vCuotaFija As Double
			Dim vExcedente As Double
			Dim vSubsidioDiario As Double
			Dim vCombinacion As Double
			Dim vDiasResto As Double
			Dim vDiaClave As Integer

			Dim TablasImpuestos As CLS_TABLAS_IMPUESTOS
			Dim TablasImpuestosSubs As CLS_TABLAS_IMPUESTOS
			Dim TablasImpuestosSDI As CLS_TABLAS_IMPUESTOS

			Dim vBaseGravableAgui As Double


			Dim vDiasProyeccion As Double
			Dim vDIAS_QUEDAN As Double
			Dim MontoMensualDiasAguinaldo As Double
			Dim vDIAS_LABORADOS As Integer
			Dim dias_laborados As Double
			Dim dias_mes As Integer
			Dim vDIAS_CALEND As Double
			Dim vSemana As Integer


			Dim dias_faltantes As Double
			' Despite its name, this counts remaining sequences including the current one, with a
			' floor of 1.
			dias_faltantes = vPERIODO.SecuenciasMes - vPERIODO.SecuenciaActual + 1

			If dias_faltantes <= 0 Then
				dias_faltantes = 1
			End If

			vSemana = IIf(vPERIODO.Categoria = "SEMANAL", 7, 15)

			' Days after this period. These extend the projected base exactly as in the previous
			' variant.
			vDIAS_QUEDAN = IIf(vPERIODO.IsMesFin = True, 0, dias_faltantes * vSemana)

			If vDIAS_QUEDAN > 0 Then
				vDIAS_QUEDAN -= vSemana
			End If

			' Days from the start of this period to month end. This is the divisor used to spread
			' the remaining month tax, e.g. 2 sequences * 7 = 14.
			vDIAS_CALEND = IIf(vPERIODO.IsMesFin = True, 0, dias_faltantes * vSemana)
			vDIAS_LABORADOS = vPERIODO.SecuenciasMes * vSemana

			dias_laborados = vCONCEPTOS("DVIG").Total + vCONCEPTOS("SEPD").Total + vCONCEPTOS("DVAC").Total
			dias_mes = dias_laborados + vANUALES.Item("DVIG").AcumuladoMensual + vANUALES.Item("SEPD").AcumuladoMensual + vANUALES.Item("DVAC").AcumuladoMensual

			If vCONCEPTOS.Item("PGR1").Capturado Then

				vCONCEPTOS.Item("PGR1").Total = vCONCEPTOS.Item("PGR1").Cap1
				vBaseGravable = vCONCEPTOS("PGR1").Total

			Else

				vBaseGravable = vCONCEPTOS("PGR1").Total + vANUALES.Item("PGR1").AcumuladoMensual + vTRABAJADOR.SueldoDiario * vDIAS_QUEDAN

			End If

			If vCONCEPTOS.Item("PGR1").Total > 0 Then

				TablasImpuestos = GetTablaImpuestos113(vBaseGravable)
				TablasImpuestosSubs = GetTablaImpuestos114(vBaseGravable)
				TablasImpuestosSDI = GetTablaImpuestos115(vBaseGravable)

				If vCONCEPTOS.Item("IMP1").Capturado Then

					vCONCEPTOS.Item("IMP1").Total = vCONCEPTOS.Item("IMP1").Cap1

				Else

					vLimiteInferior = TablasImpuestos.LimiteInferior
					vCuotaFija = TablasImpuestos.CuotaFija
					vExcedente = TablasImpuestos.Excedente / 100

					vImpuestoBase = ((vBaseGravable - vLimiteInferior) * vExcedente) + vCuotaFija


					' Only "SEMANAL" and "QUINCENAL" are handled. For any other Categoria, a
					' non-captured IMP1 keeps whatever total it already had.
					If vPERIODO.Categoria = "SEMANAL" Then

						If vPERIODO.IsMesFin = True Then

							' The sum is zero only when no DVIG, SEPD or DVAC days exist this
							' period or this month; IMP1 is then 0.
							If (dias_mes + dias_laborados = 0) Then

								vCONCEPTOS.Item("IMP1").Total = 0
							Else
								vCONCEPTOS.Item("IMP1").Total = vImpuestoBase - vANUALES.Item("IMP1").AcumuladoMensual

							End If

						Else

							If (dias_mes + dias_laborados = 0) Then

								vCONCEPTOS.Item("IMP1").Total = 0
							Else
								' Weekly, before month end: the still-unpaid month tax is spread
								' over the open days and this period's days are charged, e.g.
								' (2000 - 800) / 14 * 7 = 600.
								vCONCEPTOS.Item("IMP1").Total = (vImpuestoBase - vANUALES.Item("IMP1").AcumuladoMensual) / vDIAS_CALEND * dias_laborados

							End If
						End If
					End If


					If vPERIODO.Categoria = "QUINCENAL" Then

						If vPERIODO.IsMesFin = True Then

							If (dias_mes + dias_laborados = 0) Then

								vCONCEPTOS.Item("IMP1").Total = 0
							Else
								vCONCEPTOS.Item("IMP1").Total = vImpuestoBase - vANUALES.Item("IMP1").AcumuladoMensual

							End If

						Else

							If (dias_mes + dias_laborados = 0) Then

								vCONCEPTOS.Item("IMP1").Total = 0
							Else
								' Fortnightly, before month end, the full projected month tax is
								' spread without subtracting the accumulated IMP1, e.g. 2000 / 30
								' * 15 = 1000.
								vCONCEPTOS.Item("IMP1").Total = vImpuestoBase / vDIAS_CALEND * dias_laborados

							End If
						End If
					End If

				End If



				If vCONCEPTOS("CRED").Capturado Then

					vCONCEPTOS("CRED").Total = vCONCEPTOS("CRED").Cap1

				Else

					vCuotaFija = TablasImpuestosSDI.CuotaFija

					' A positive CuotaFija from table 115 is charged with the same per-category
					' rules as IMP1.
					If vCuotaFija > 0 Then

						If vPERIODO.Categoria = "SEMANAL" Then

							If vPERIODO.IsMesFin = True Then
								If (dias_mes + dias_laborados = 0) Then
									vCONCEPTOS("CRED").Total = 0
								Else
									vCONCEPTOS("CRED").Total = vCuotaFija - vANUALES("CRED").AcumuladoMensual
								End If
							Else
								If (dias_mes + dias_laborados = 0) Then
									vCONCEPTOS("CRED").Total = 0
								Else
									vCONCEPTOS("CRED").Total = (vCuotaFija - vANUALES("CRED").AcumuladoMensual) / vDIAS_CALEND * dias_laborados
								End If

							End If

						End If

						If vPERIODO.Categoria = "QUINCENAL" Then

							If vPERIODO.IsMesFin = True Then
								If (dias_mes + dias_laborados = 0) Then
									vCONCEPTOS("CRED").Total = 0
								Else
									vCONCEPTOS("CRED").Total = vCuotaFija - vANUALES("CRED").AcumuladoMensual
								End If

							Else
								If (dias_mes + dias_laborados = 0) Then
									vCONCEPTOS("CRED").Total = 0
								Else
									vCONCEPTOS("CRED").Total = vCuotaFija / vDIAS_CALEND * dias_laborados

								End If
							End If
						End If
					Else
						' With no positive CuotaFija, CRED is 0. If CRED was already accumulated,
						' it is reversed by charging its negative, e.g. 120 accumulated gives
						' -120.
						vCONCEPTOS("CRED").Total = 0

						If vANUALES("CRED").AcumuladoMensual > 0 Then
							vCONCEPTOS("CRED").Total = vANUALES("CRED").AcumuladoMensual * -1

						End If

					End If

				End If


			Else
				vCONCEPTOS("IMP1").Total = 0
				vCONCEPTOS("CRED").Total = 0

			End If

			vImss = vCONCEPTOS("IMP1").Total - vCONCEPTOS("CRED").Total

			If vImss > 0 Then

				vCONCEPTOS("51").Total = vImss
				vCONCEPTOS("51A").Total = 0

			ElseIf vImss < 0 Then

				vCONCEPTOS("51").Total = 0
				vCONCEPTOS("51A").Total = vImss

			End If

			' Before month end, any non-zero "51A" is cancelled: both results are cleared and CRED
			' is set equal to IMP1, which makes this period net zero.
			If vPERIODO.IsMesFin = False And vCONCEPTOS("51A").Total <> 0 Then

				vCONCEPTOS("51").Total = 0
				vCONCEPTOS("51A").Total = 0
				vCONCEPTOS("CRED").Total = vCONCEPTOS("IMP1").Total

			End If


			If vPERIODO.IsMesFin = True And vCONCEPTOS("51A").Total < 0 Then
				' At month end a negative "51A" is prorated by accumulated DVIG and SEPD plus this
				' period's days over the full month length.
				vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Total / vDIAS_LABORADOS * (vANUALES("DVIG").AcumuladoMensual + vANUALES("SEPD").AcumuladoMensual + dias_laborados)
			End If


			' The capture overrides work as in the other variants; a captured "51A" applied last
			' clears "51".
			If vCONCEPTOS("51").Capturado Then

				If vCONCEPTOS("51").Cap1 <> 0 Then
					vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap1

				ElseIf vCONCEPTOS("51").Cap2 <> 0 Then
					vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap2

				ElseIf vCONCEPTOS("51").Cap3 <> 0 Then
					vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap3

				End If

				vCONCEPTOS("51A").Total = 0
			End If

			If vCONCEPTOS("51A").Capturado Then


				If vCONCEPTOS("51A").Cap1 <> 0 Then
					vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap1

				ElseIf vCONCEPTOS("51A").Cap2 <> 0 Then
					vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap2

				ElseIf vCONCEPTOS("51A").Cap3 <> 0 Then
					vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap3

				End If
				vCONCEPTOS("51").Total = 0

			End If

		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Fixed-projection variant: scales this period to gPARAMS02.DiasProyecta days, applies the
	''' tables, and scales the result back to this period's days. No month accumulations are used.
	''' </summary>
	Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

		Try

			Dim vTRABAJADOR As CLS_TRABAJADORc
			Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim vANUALES As CLS_COLLECTION_CONCEPTOS
			Dim vPERIODO As CLS_PERIODO

			vTRABAJADOR = mTRABAJADOR
			vCONCEPTOS = mCONCEPTOS
			vPERIODO = mPERIODO
			vANUALES = mANUALES

			Dim vBaseGravable_E As Double
			Dim vBaseGravable_Q As Double
			Dim vImpuesto As Double
			Dim vImpuestoEpacial As Double

			Dim vTablaImpuestos_113 As CLS_TABLAS_IMPUESTOS
			Dim vTablaImpuestos_114 As CLS_TABLAS_IMPUESTOS
			Dim vTablaImpuestos_115 As CLS_TABLAS_IMPUESTOS

			Dim vBaseGravable_E_Mensual As Double
			Dim vLimiteInferior As Double
			Dim vCuotaFija As Double
			Dim vExcedente As Double

			Dim vSubsidioApliar As Double
			Dim vSubsidio As Double


			Dim vImss As Double


			Dim vDiasProyeccion As Double
			Dim vDIAS_LABORADOS As Double


			vDiasProyeccion = gPARAMS02.DiasProyecta

			' The days exclude "DIASX", unlike the month-adjusted variant, and still subtract
			' "DAUS".
			vDIAS_LABORADOS = vCONCEPTOS.Item("DVIG").Total + vCONCEPTOS.Item("DPEND").Total + vCONCEPTOS.Item("DVAC").Total + vCONCEPTOS.Item("DIASC").Total + vCONCEPTOS.Item("SEPD").Total + vCONCEPTOS.Item("DFXV").Total
			vDIAS_LABORADOS -= vCONCEPTOS.Item("DAUS").Total


			If vCONCEPTOS.Item("PGR1").Total > 0 Then


				' Projected base, e.g. 1400 over 7 days with 30 projection days gives 6000. Zero
				' or negative days give a base of 0.
				vBaseGravable_E = IIf(vDIAS_LABORADOS > 0, vCONCEPTOS.Item("PGR1").Total / vDIAS_LABORADOS * vDiasProyeccion, 0)

				' As in the month-adjusted variant, the first non-zero Cap value replaces both
				' PGR1 and the base, without the Capturado flag.
				If vCONCEPTOS.Item("PGR1").Cap1 <> 0 Then

					vCONCEPTOS.Item("PGR1").Total = vCONCEPTOS.Item("PGR1").Cap1
					vBaseGravable_E = vCONCEPTOS.Item("PGR1").Total

				ElseIf vCONCEPTOS.Item("PGR1").Cap2 <> 0 Then

					vCONCEPTOS.Item("PGR1").Total = vCONCEPTOS.Item("PGR1").Cap2
					vBaseGravable_E = vCONCEPTOS.Item("PGR1").Total

				ElseIf vCONCEPTOS.Item("PGR1").Cap3 <> 0 Then

					vCONCEPTOS.Item("PGR1").Total = vCONCEPTOS.Item("PGR1").Cap3
					vBaseGravable_E = vCONCEPTOS.Item("PGR1").Total

				End If


				vTablaImpuestos_113 = GetTablaImpuestos113(vBaseGravable_E)
				vTablaImpuestos_114 = GetTablaImpuestos114(vBaseGravable_E)
				vTablaImpuestos_115 = GetTablaImpuestos115(vBaseGravable_E)


				vLimiteInferior = vTablaImpuestos_113.LimiteInferior
				vCuotaFija = vTablaImpuestos_113.CuotaFija
				vExcedente = vTablaImpuestos_113.Excedente / 100


				vImpuestoEpacial = ((vBaseGravable_E - vLimiteInferior) * vExcedente) + vCuotaFija


				' The projected tax is brought back to this period's days, e.g. 600 / 30 * 7 =
				' 140.
				vImpuesto = vImpuestoEpacial / vDiasProyeccion * vDIAS_LABORADOS
				vCONCEPTOS.Item("IMP1").Total = vImpuesto

				If vCONCEPTOS.Item("IMP1").Capturado = True Then


					If vCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
						vCONCEPTOS.Item("IMP1").Total = vCONCEPTOS.Item("IMP1").Cap1

					ElseIf vCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
						vCONCEPTOS.Item("IMP1").Total = vCONCEPTOS.Item("IMP1").Cap2

					ElseIf vCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
						vCONCEPTOS.Item("IMP1").Total = vCONCEPTOS.Item("IMP1").Cap3

					End If

				End If


				vCONCEPTOS.Item("SUBS").Total = 0


				vCuotaFija = vTablaImpuestos_115.CuotaFija
				' CRED is table 115's CuotaFija prorated the same way, then overridden by the
				' first non-zero Cap value.
				vSubsidio = vCuotaFija / vDiasProyeccion * vDIAS_LABORADOS
				vCONCEPTOS.Item("CRED").Total = vSubsidio


				If vCONCEPTOS.Item("CRED").Cap1 <> 0 Then

					vCONCEPTOS.Item("CRED").Total = vCONCEPTOS.Item("CRED").Cap1

				ElseIf vCONCEPTOS.Item("CRED").Cap2 <> 0 Then

					vCONCEPTOS.Item("CRED").Total = vCONCEPTOS.Item("CRED").Cap2

				ElseIf vCONCEPTOS.Item("CRED").Cap3 <> 0 Then

					vCONCEPTOS.Item("CRED").Total = vCONCEPTOS.Item("CRED").Cap3

				End If

			Else

				vCONCEPTOS.Item("IMP1").Total = 0
				vCONCEPTOS.Item("SUBS").Total = 0
				vCONCEPTOS.Item("CRED").Total = 0

			End If

			' SUBS is included in the net here, but both branches above set it to 0, so the net
			' equals IMP1 minus CRED.
			vImss = vCONCEPTOS.Item("IMP1").Total - (vCONCEPTOS.Item("SUBS").Total + vCONCEPTOS.Item("CRED").Total)


			If vImss > 0 Then

				vCONCEPTOS.Item("51").Total = vImss
				vCONCEPTOS.Item("51A").Total = 0

			ElseIf vImss < 0 Then

				vCONCEPTOS.Item("51").Total = 0
				vCONCEPTOS.Item("51A").Total = vImss

			End If


			' The overrides work as before: a captured "51" clears "51A", then a captured "51A"
			' clears "51".
			If vCONCEPTOS.Item("51").Capturado = True Then

				vCONCEPTOS.Item("51A").Total = 0

				If vCONCEPTOS.Item("51").Cap1 <> 0 Then
					vCONCEPTOS.Item("51").Total = vCONCEPTOS.Item("51").Cap1

				ElseIf vCONCEPTOS.Item("51").Cap2 <> 0 Then
					vCONCEPTOS.Item("51").Total = vCONCEPTOS.Item("51").Cap2

				ElseIf vCONCEPTOS.Item("51").Cap3 <> 0 Then
					vCONCEPTOS.Item("51").Total = vCONCEPTOS.Item("51").Cap3

				End If

			End If


			If vCONCEPTOS.Item("51A").Capturado = True Then

				vCONCEPTOS.Item("51").Total = 0

				If vCONCEPTOS.Item("51A").Cap1 <> 0 Then
					vCONCEPTOS.Item("51A").Total = vCONCEPTOS.Item("51A").Cap1

				ElseIf vCONCEPTOS.Item("51A").Cap2 <> 0 Then
					vCONCEPTOS.Item("51A").Total = vCONCEPTOS.Item("51A").Cap2

				ElseIf vCONCEPTOS.Item("51A").Cap3 <> 0 Then
					vCONCEPTOS.Item("51A").Total = vCONCEPTOS.Item("51A").Cap3

				End If

			End If


		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try


	End Function


End Class
