' Computes a worker's payroll tax concepts for one period by reading and writing Total on items of
' mCONCEPTOS, with month-to-date figures taken from AcumuladoMensual in mANUALES. The tax methods
' look up bracket tables for an income base, compute IMP1 (tax) and CRED (credit), and split IMP1
' minus CRED into "51" when positive or "51A" when negative. They differ in how the base is
' projected: by days, by remaining periods, or by daily salary for the days still to pay. A
' concept whose Capturado flag is set has its Cap1 value override the computed Total. Every method
' catches its own exceptions and shows them in a message box, so Totals already written stay in
' place and callers see no error.
Option Compare Binary
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALC_NOMINA
Partial Public Class CLS_PELRIRIO
	Implements I_FORMULARIO
	'Vales de despensa
	Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' When 53 is captured, its Cap1 also overwrites 45 so both stay equal; otherwise
				' 53 copies 45's current Total, so 45 must already be computed.
				If .Item("53").Capturado Then
					.Item("53").Total = .Item("53").Cap1
					.Item("45").Total = .Item("53").Cap1
				Else
					.Item("53").Total = .Item("45").Total
				End If
			End With
		Catch ex As Exception
			' Errors are only shown, not rethrown; any Total assigned before the failure keeps its
			' new value.
			MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Projects the period's PGR1 to a month using DIASPROYECTA, taxes it with the bracket tables,
	''' and prorates the tax and credit back to the days worked; at month end it uses real
	''' month-to-date income and subtracts what was already withheld.
	''' </summary>
	Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mANUALES
					With mPERIODO
						With mCONCEPTOS
							Dim Importe113 As Double
							Dim Limite113 As Double
							Dim Excede113 As Double
							Dim Porcentaje113 As Double

							Dim PERCEPCION_PERIODO As Double
							Dim IMPUESTO_PERIODO As Double
							Dim SUBSIDIO_PERIODO As Double
							Dim CREDITO_PERIODO As Double

							Dim DIASPROYECTA As Double = gPARAMS02.DiasProyecta

							Dim PERCEPCION_PERIODOS_LABORADOS As Double
							Dim PERCEPCION_PERIODOS_ANTERIORES As Double
							Dim PERCEPCION_PERIODOS_TOTALES As Double

							' This day sum, less DAUS, is the day count used to project and
							' prorate below.
							PERCEPCION_PERIODOS_LABORADOS = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("DVAA").Total + .Item("SEPVA").Total
							PERCEPCION_PERIODOS_LABORADOS -= .Item("DAUS").Total

							PERCEPCION_PERIODOS_ANTERIORES = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual + mANUALES.Item("DVAA").AcumuladoMensual + mANUALES.Item("SEPVA").AcumuladoMensual
							PERCEPCION_PERIODOS_ANTERIORES -= mANUALES.Item("DAUS").AcumuladoMensual

							PERCEPCION_PERIODOS_TOTALES = PERCEPCION_PERIODOS_LABORADOS + PERCEPCION_PERIODOS_ANTERIORES

							' With no positive PGR1, the Else branch zeroes IMP1, SUBS and CRED,
							' so the split below yields no tax.
							If .Item("PGR1").Total > 0 Then
								If mPERIODO.IsMesFin Then
									' Month end taxes the actual month: accumulated PGR1 plus this
									' period.
									PERCEPCION_PERIODO = mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total
								Else
									' With zero days the base stays 0 instead of dividing by zero.
									If PERCEPCION_PERIODOS_LABORADOS <> 0 Then
										' Example: PGR1 3000 over 15 days with DIASPROYECTA 30
										' projects to 6000.
										PERCEPCION_PERIODO = .Item("PGR1").Total / PERCEPCION_PERIODOS_LABORADOS * DIASPROYECTA
									End If
								End If

								' Runs after the projection, so a captured PGR1 becomes the base
								' as-is, unprojected.
								If .Item("PGR1").Capturado Then
									.Item("PGR1").Total = .Item("PGR1").Cap1
									PERCEPCION_PERIODO = .Item("PGR1").Total
								End If

								Dim TABLA113 As CLS_TABLAS_IMPUESTOS
								TABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCEPCION_PERIODO)

								Dim TABLA114 As CLS_TABLAS_IMPUESTOS
								TABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCEPCION_PERIODO)

								Dim TABLA115 As CLS_TABLAS_IMPUESTOS
								TABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCEPCION_PERIODO)

								Limite113 = TABLA113.LimiteInferior
								Importe113 = TABLA113.CuotaFija
								Porcentaje113 = TABLA113.Excedente / 100
								' Bracket tax: excess over the lower limit times the rate plus the
								' fixed fee. Example: base 6000, limit 5000, rate 10, fee 300
								' gives 1000 * 0.10 + 300 = 400.
								Excede113 = (PERCEPCION_PERIODO - Limite113) * Porcentaje113 + Importe113

								If mPERIODO.IsMesFin Then
									Excede113 = Excede113 - mANUALES.Item("IMP1").AcumuladoMensual
								Else
									' Scales the monthly tax back to days worked; in the example,
									' 400 / 30 * 15 = 200.
									Excede113 = Excede113 / DIASPROYECTA * PERCEPCION_PERIODOS_LABORADOS
								End If
								.Item("IMP1").Total = Excede113
								' A captured IMP1 replaces the computed one before the difference
								' is taken.
								If .Item("IMP1").Capturado Then
									.Item("IMP1").Total = .Item("IMP1").Cap1
								End If

								.Item("SUBS").Total = 0

								' Credit is the fixed fee of the table 115 bracket; month end
								' subtracts credit already granted and prorates by mPERIODO.Dias.
								' Example: fee 200, accumulated 80, Dias 15, 15 days worked gives
								' (200 - 80) / 15 * 15 = 120.
								CREDITO_PERIODO = TABLA115.CuotaFija
								If mPERIODO.IsMesFin Then
									CREDITO_PERIODO = CREDITO_PERIODO - mANUALES.Item("CRED").AcumuladoMensual
									CREDITO_PERIODO = CREDITO_PERIODO / mPERIODO.Dias * PERCEPCION_PERIODOS_LABORADOS
								Else
									CREDITO_PERIODO = CREDITO_PERIODO / DIASPROYECTA * PERCEPCION_PERIODOS_LABORADOS
								End If

								.Item("CRED").Total = CREDITO_PERIODO

								If .Item("CRED").Capturado Then
									.Item("CRED").Total = .Item("CRED").Cap1
								End If
							Else
								.Item("IMP1").Total = 0
								.Item("SUBS").Total = 0
								.Item("CRED").Total = 0
							End If

							Dim diferencia As Double
							' Positive difference goes to 51, negative to 51A as a negative value;
							' a difference of exactly zero leaves both Totals as they were.
							' Example: IMP1 200, CRED 120 gives 51 = 80.
							diferencia = .Item("IMP1").Total - .Item("CRED").Total

							If diferencia > 0 Then
								.Item("51").Total = diferencia
								.Item("51A").Total = 0
							ElseIf diferencia < 0 Then
								.Item("51").Total = 0
								.Item("51A").Total = diferencia
							End If

							' Negative tax moves its absolute value to 800 and clears both 51 and
							' 51A.
							If .Item("IMP1").Total < 0 Then
								.Item("800").Total = .Item("IMP1").Total * -1
								.Item("51").Total = 0
								.Item("51A").Total = 0
							End If

							' Both captures are checked in order, so if 51 and 51A are both
							' captured, 51A wins and 51 ends at zero.
							If .Item("51").Capturado Then
								.Item("51").Total = .Item("51").Cap1
								.Item("51A").Total = 0
							End If
							If .Item("51A").Capturado Then
								.Item("51").Total = 0
								.Item("51A").Total = .Item("51A").Cap1
							End If

						End With
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Assumes PGR1 repeats in every remaining period of the month, taxes that monthly total,
	''' subtracts what was withheld earlier in the month, and spreads the rest evenly over the
	''' remaining periods.
	''' </summary>
	Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mANUALES
					With mPERIODO
						With mCONCEPTOS
							Dim Importe113 As Double
							Dim Limite113 As Double
							Dim Excede113 As Double
							Dim Porcentaje113 As Double
							Dim PERCEPCION_PERIODO As Double
							Dim IMPUESTO_PERIODO As Double
							Dim SUBSIDIO_PERIODO As Double
							Dim CREDITO_PERIODO As Double
							Dim Diferencia As Double

							' Remaining periods including the current one. Example: SecuenciasMes
							' 4 and SecuenciaActual 2 give 3; values of 0 or less are clamped to 1
							' so the division below never divides by zero.
							Dim PERIODOS_MES As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
							If PERIODOS_MES <= 0 Then
								PERIODOS_MES = 1
							End If

							'PERCEPCION
							Dim TABLA113 As CLS_TABLAS_IMPUESTOS
							Dim TABLA114 As CLS_TABLAS_IMPUESTOS
							Dim TABLA115 As CLS_TABLAS_IMPUESTOS

							' A captured PGR1 is taken as the whole monthly base and is not
							' multiplied by the remaining periods.
							If .Item("PGR1").Capturado Then
								.Item("PGR1").Total = .Item("PGR1").Cap1
								PERCEPCION_PERIODO = .Item("PGR1").Total
							Else
								' Example: PGR1 2000 over 3 remaining periods plus 1500
								' accumulated gives a base of 7500.
								PERCEPCION_PERIODO = .Item("PGR1").Total * PERIODOS_MES + mANUALES.Item("PGR1").AcumuladoMensual
							End If

							' Checked after the capture, so a captured PGR1 decides whether tax is
							' computed.
							If .Item("PGR1").Total > 0 Then

								TABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCEPCION_PERIODO)
								TABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCEPCION_PERIODO)
								TABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCEPCION_PERIODO)

								If .Item("IMP1").Capturado Then
									.Item("IMP1").Total = .Item("IMP1").Cap1
								Else
									Limite113 = TABLA113.LimiteInferior
									Importe113 = TABLA113.CuotaFija
									Porcentaje113 = TABLA113.Excedente / 100
									Excede113 = (PERCEPCION_PERIODO - Limite113) * Porcentaje113 + Importe113

									' Month tax less IMP1 already accumulated this month is what
									' is left to withhold.
									.Item("IMP1").Total = Excede113 - mANUALES.Item("IMP1").AcumuladoMensual
								End If

								If .Item("CRED").Capturado Then
									.Item("CRED").Total = .Item("CRED").Cap1
								Else
									CREDITO_PERIODO = TABLA115.CuotaFija
									.Item("CRED").Total = CREDITO_PERIODO - mANUALES.Item("CRED").AcumuladoMensual
								End If

								' The division also applies to captured IMP1 and CRED. Example:
								' 600 left over 3 periods gives 200 this period.
								.Item("IMP1").Total = .Item("IMP1").Total / PERIODOS_MES
								.Item("CRED").Total = .Item("CRED").Total / PERIODOS_MES
							Else
								.Item("IMP1").Total = 0
								.Item("CRED").Total = 0
								.Item("SUBS").Total = 0
							End If
							'Fin Percepción

							Diferencia = .Item("IMP1").Total - .Item("CRED").Total

							If Diferencia > 0 Then
								.Item("51").Total = Diferencia
								.Item("51A").Total = 0
							ElseIf Diferencia < 0 Then
								.Item("51").Total = 0
								.Item("51A").Total = Diferencia
							End If

							If .Item("51").Capturado Then
								.Item("51").Total = .Item("51").Cap1
								.Item("51A").Total = 0
							End If
							If .Item("51A").Capturado Then
								.Item("51A").Total = .Item("51A").Cap1
								.Item("51").Total = 0
							End If

						End With
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Projects the month as income so far plus daily salary for the days still to pay, taxes it,
	''' and mid-month prorates tax and credit by days worked over the days remaining; at month end
	''' it settles against month accumulations and scales a negative 51A by days.
	''' </summary>
	Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mANUALES
					With mPERIODO
						With mCONCEPTOS
							Dim Importe113 As Double
							Dim Limite113 As Double
							Dim Excede113 As Double
							Dim Porcentaje113 As Double
							Dim PERCEPCION_PERIODO As Double
							Dim IMPUESTO_PERIODO As Double
							Dim SUBSIDIO_PERIODO As Double
							Dim CREDITO_PERIODO As Double
							Dim Diferencia As Double

							Dim PERIODOS_MES As Double = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
							If PERIODOS_MES <= 0 Then
								PERIODOS_MES = 1
							End If

							Dim PERIODOS_A_PAGAR As Double
							Dim PERIODOS_PAGADOS As Double
							Dim PERIODOS_MES_TOTAL As Integer

							' Any category other than "SEMANAL", including "QUINCENAL", counts 15
							' days per period.
							Dim DIAS_PERIODO As Integer = CInt(IIf(mPERIODO.Categoria = "SEMANAL", 7, 15))
							' Days still to pay after this period; 0 at month end. Example:
							' quincenal with 2 remaining periods gives 2 * 15 - 15 = 15.
							PERIODOS_A_PAGAR = IIf(mPERIODO.IsMesFin = True, 0, PERIODOS_MES * DIAS_PERIODO)
							If PERIODOS_A_PAGAR > 0 Then
								PERIODOS_A_PAGAR = PERIODOS_A_PAGAR - DIAS_PERIODO
							End If
							' Unlike the value above it keeps the current period, giving 30 in the
							' example; it is only divided by off month end, where it is at least
							' DIAS_PERIODO.
							PERIODOS_PAGADOS = IIf(mPERIODO.IsMesFin = True, 0, PERIODOS_MES * DIAS_PERIODO)
							' Days in the whole month. Example: 4 weekly periods give 28.
							PERIODOS_MES_TOTAL = mPERIODO.SecuenciasMes * DIAS_PERIODO

							Dim PERCEPCION_PERIODOS_LABORADOS As Double
							Dim PERCEPCION_PERIODOS_ANTERIORES As Integer

							' This day count uses five concepts only and does not subtract DAUS.
							PERCEPCION_PERIODOS_LABORADOS = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DVAA").Total + .Item("SEPVA").Total
							' Integer sum of this period's days and the accumulated days, rounded
							' by CInt; it is only compared with zero to drop tax and credit when
							' no days were worked.
							PERCEPCION_PERIODOS_ANTERIORES = CInt(PERCEPCION_PERIODOS_LABORADOS + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DVAA").AcumuladoMensual + mANUALES.Item("SEPVA").AcumuladoMensual)

							'PERCEPCION
							Dim TABLA113 As CLS_TABLAS_IMPUESTOS
							Dim TABLA114 As CLS_TABLAS_IMPUESTOS
							Dim TABLA115 As CLS_TABLAS_IMPUESTOS

							If .Item("PGR1").Capturado Then
								.Item("PGR1").Total = .Item("PGR1").Cap1
								PERCEPCION_PERIODO = .Item("PGR1").Total
							Else
								' Example: PGR1 3000, nothing accumulated, SueldoDiario 200 and 15
								' days to pay give 6000.
								PERCEPCION_PERIODO = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * PERIODOS_A_PAGAR
							End If

							If .Item("PGR1").Total > 0 Then

								TABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCEPCION_PERIODO)
								TABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCEPCION_PERIODO)
								TABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCEPCION_PERIODO)

								If .Item("IMP1").Capturado Then
									.Item("IMP1").Total = .Item("IMP1").Cap1
								Else
									Limite113 = TABLA113.LimiteInferior
									Importe113 = TABLA113.CuotaFija
									Porcentaje113 = TABLA113.Excedente / 100
									Excede113 = (PERCEPCION_PERIODO - Limite113) * Porcentaje113 + Importe113

									' Weekly mid-month prorates the tax still owed. Example: 400
									' owed, PERIODOS_PAGADOS 14, 7 days worked gives 400 / 14 * 7
									' = 200.
									If mPERIODO.Categoria = "SEMANAL" Then
										If mPERIODO.IsMesFin Then
											If PERCEPCION_PERIODOS_ANTERIORES + PERCEPCION_PERIODOS_LABORADOS = 0 Then
												.Item("IMP1").Total = 0
											Else
												.Item("IMP1").Total = Excede113 - mANUALES.Item("IMP1").AcumuladoMensual
											End If
										Else
											If PERCEPCION_PERIODOS_ANTERIORES + PERCEPCION_PERIODOS_LABORADOS = 0 Then
												.Item("IMP1").Total = 0
											Else
												.Item("IMP1").Total = (Excede113 - mANUALES.Item("IMP1").AcumuladoMensual) / PERIODOS_PAGADOS * PERCEPCION_PERIODOS_LABORADOS
											End If
										End If
									End If
									' The quincenal mid-month case prorates the full bracket tax
									' without subtracting accumulated IMP1; categories other than
									' these two leave IMP1 unchanged.
									If mPERIODO.Categoria = "QUINCENAL" Then
										If mPERIODO.IsMesFin Then
											If PERCEPCION_PERIODOS_ANTERIORES + PERCEPCION_PERIODOS_LABORADOS = 0 Then
												.Item("IMP1").Total = 0
											Else
												.Item("IMP1").Total = Excede113 - mANUALES.Item("IMP1").AcumuladoMensual
											End If
										Else
											If PERCEPCION_PERIODOS_ANTERIORES + PERCEPCION_PERIODOS_LABORADOS = 0 Then
												.Item("IMP1").Total = 0
											Else
												.Item("IMP1").Total = Excede113 / PERIODOS_PAGADOS * PERCEPCION_PERIODOS_LABORADOS
											End If
										End If
									End If
								End If

								If .Item("CRED").Capturado Then
									.Item("CRED").Total = .Item("CRED").Cap1
								Else
									CREDITO_PERIODO = TABLA115.CuotaFija
									' A positive fee follows the same weekly and quincenal pattern
									' as IMP1; a zero or negative fee sets CRED to zero, or to
									' minus the accumulated CRED when that is positive
									' (accumulated 50 gives -50).
									If CREDITO_PERIODO > 0 Then
										If mPERIODO.Categoria = "SEMANAL" Then
											If mPERIODO.IsMesFin Then
												If PERCEPCION_PERIODOS_ANTERIORES + PERCEPCION_PERIODOS_LABORADOS = 0 Then
													.Item("CRED").Total = 0
												Else
													.Item("CRED").Total = CREDITO_PERIODO - mANUALES.Item("CRED").AcumuladoMensual
												End If
											Else
												If PERCEPCION_PERIODOS_ANTERIORES + PERCEPCION_PERIODOS_LABORADOS = 0 Then
													.Item("CRED").Total = 0
												Else
													.Item("CRED").Total = (CREDITO_PERIODO - mANUALES.Item("CRED").AcumuladoMensual) / PERIODOS_PAGADOS * PERCEPCION_PERIODOS_LABORADOS
												End If
											End If
										End If
										If mPERIODO.Categoria = "QUINCENAL" Then
											If mPERIODO.IsMesFin Then
												If PERCEPCION_PERIODOS_ANTERIORES + PERCEPCION_PERIODOS_LABORADOS = 0 Then
													.Item("CRED").Total = 0
												Else
													.Item("CRED").Total = CREDITO_PERIODO - mANUALES.Item("CRED").AcumuladoMensual
												End If
											Else
												If PERCEPCION_PERIODOS_ANTERIORES + PERCEPCION_PERIODOS_LABORADOS = 0 Then
													.Item("CRED").Total = 0
												Else
													.Item("CRED").Total = CREDITO_PERIODO / PERIODOS_PAGADOS * PERCEPCION_PERIODOS_LABORADOS
												End If
											End If
										End If
									Else
										.Item("CRED").Total = 0
										If mANUALES.Item("CRED").AcumuladoMensual > 0.0 Then
											.Item("CRED").Total = mANUALES.Item("CRED").AcumuladoMensual * (-1)
										End If
									End If
								End If

							Else
								.Item("IMP1").Total = 0
								.Item("CRED").Total = 0
							End If

							Diferencia = .Item("IMP1").Total - .Item("CRED").Total
							If Diferencia > 0 Then
								.Item("51").Total = Diferencia
								.Item("51A").Total = 0
							ElseIf Diferencia < 0 Then
								.Item("51").Total = 0
								.Item("51A").Total = Diferencia
							End If

							' Mid-month a nonzero 51A is suppressed: 51 and 51A become zero and
							' CRED is set equal to IMP1 so the two cancel.
							If mPERIODO.IsMesFin = False And .Item("51A").Total <> 0 Then
								.Item("51").Total = 0
								.Item("51A").Total = 0
								.Item("CRED").Total = .Item("IMP1").Total
							End If

							If mPERIODO.IsMesFin = True And .Item("51A").Total < 0 Then
								' Month end scales a negative 51A by days. Example: -60 with a
								' 30-day month, 15 accumulated days and 15 this period stays -60;
								' with only 15 days in total it becomes -30.
								.Item("51A").Total = (.Item("51A").Total / PERIODOS_MES_TOTAL) * (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + PERCEPCION_PERIODOS_LABORADOS)
							End If

							If .Item("51").Capturado Then
								.Item("51").Total = .Item("51").Cap1
								.Item("51A").Total = 0
							End If
							' As in the other methods, a captured 51A overrides a captured 51.
							If .Item("51A").Capturado Then
								.Item("51A").Total = .Item("51A").Cap1
								.Item("51").Total = 0
							End If

						End With
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
		End Try
	End Function

	'Funciones propias de Cliente
	Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mPERIODO
					With mCONCEPTOS

						'Inicializar Variables
						Dim PERCEPCION_PERIODO As Double
						Dim IMPUESTO_PERIODO As Double
						Dim SUBSIDIO_PERIODO As Double
						Dim CREDITO_PERIODO As Double

						' PGR1 is the base as-is, with no projection or accumulation; the table
						' named in mPERIODO.Tabla_Ispt supplies the tax for IMP1 and the subsidy
						' for CRED.
						PERCEPCION_PERIODO = .Item("PGR1").Total

						IMPUESTO_PERIODO = 0
						SUBSIDIO_PERIODO = 0
						' A zero or negative base leaves both at zero.
						If PERCEPCION_PERIODO > 0 Then
							IMPUESTO_PERIODO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim(), PERCEPCION_PERIODO)
							SUBSIDIO_PERIODO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim(), PERCEPCION_PERIODO)

						End If

						.Item("IMP1").Total = IMPUESTO_PERIODO
						.Item("CRED").Total = SUBSIDIO_PERIODO

						' Captures override after computing but before the difference, so the
						' split below uses the captured values.
						If .Item("IMP1").Capturado Then
							.Item("IMP1").Total = .Item("IMP1").Cap1
						End If

						If .Item("CRED").Capturado Then
							.Item("CRED").Total = .Item("CRED").Cap1
						End If

						Dim diferencia As Double
						diferencia = .Item("IMP1").Total - .Item("CRED").Total

						If diferencia > 0 Then
							.Item("51").Total = diferencia
							.Item("51A").Total = 0
						ElseIf diferencia < 0 Then
							.Item("51").Total = 0
							.Item("51A").Total = diferencia
						End If

						If .Item("51").Capturado Then
							.Item("51").Total = .Item("51").Cap1
							.Item("51A").Total = 0
						End If
						If .Item("51A").Capturado Then
							.Item("51A").Total = .Item("51A").Cap1
							.Item("51").Total = 0
						End If

					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' A captured 51C takes Cap1; otherwise its Total is left as found. Exento and Gravado are
	''' zeroed in both cases.
	''' </summary>
	Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("51C").Capturado Then
					.Item("51C").Total = .Item("51C").Cap1
				End If
				.Item("51C").Exento = 0
				.Item("51C").Gravado = 0
			End With

		Catch ex As Exception
			MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same pattern as 51C, applied to concept 51D.
	''' </summary>
	Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("51D").Capturado Then
					.Item("51D").Total = .Item("51D").Cap1
				End If
				.Item("51D").Exento = 0
				.Item("51D").Gravado = 0
			End With

		Catch ex As Exception
			MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Builds 51B from concepts 30, 21 and 29 whose Reglamento is 86: each amount X is spread over
	''' DIAS days of a year and added to a month of salary, and the extra tax this causes, divided
	''' by that spread, gives a rate applied to all of X.
	''' </summary>
	Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim IUSP086_27 As CLS_IMPUESTOS = New CLS_IMPUESTOS
		Dim IUSP086_30 As CLS_IMPUESTOS = New CLS_IMPUESTOS
		Dim IUSP086_21 As CLS_IMPUESTOS = New CLS_IMPUESTOS
		Try
			Dim c As CLS_COLLECTION_CONCEPTOS
			c = mCONCEPTOS
			Dim ISPT_086_30, ISPT_086_21, ISPT_086_29 As Double
			Dim DIAS As Integer
			'PARAMS
			DIAS = 30
			' Monthly salary for 30 days; the tax on it alone, computed into IUSP086_27 next, is
			' the baseline subtracted in each branch.
			Dim SUELDO As Double = mTRABAJADOR.SueldoDiario * DIAS

			'PARAMS
			IUSP086_27.CalculoReglamento113SinSubsEmp_(SUELDO)

			If c.Item("30").Reglamento = 86 Then
				Dim X, A, B, C_, D As Double

				' Precedence for 30: a captured 51B, then a captured 51D with Cap3 = 1, then the
				' calculation; a captured 51D with any other Cap3 leaves this part at zero.
				If c.Item("51B").Capturado Then
					ISPT_086_30 = c.Item("51B").Cap1
				Else
					If c.Item("51D").Capturado Then
						If c.Item("51D").Cap3 = 1 Then
							ISPT_086_30 = c.Item("51D").Cap1
						End If
					Else
						' Example: X 36500 gives A 3000; with SUELDO 9000, B is 12000; tax 1800 on
						' B and 1200 on SUELDO gives C_ 600, D 0.2, so the tax is 7300.
						X = c.Item("30").Total - c.Item("EX30").Total
						A = (X / 365) * DIAS
						B = SUELDO + A
						IUSP086_30.CalculoReglamento113SinSubsEmp_(B)
						C_ = IUSP086_30.ISPT - IUSP086_27.ISPT
						' A is zero only when X is zero, so skipping it avoids dividing by zero.
						If A <> 0 Then
							D = C_ / A
							ISPT_086_30 = X * D
						Else
							ISPT_086_30 = 0
						End If

					End If
				End If

			Else
				ISPT_086_30 = 0
			End If

			If c.Item("21").Reglamento = 86 Then
				Dim X, A, B, C_, D As Double

				' Concept 21 subtracts its exempt part EX21 the same way.
				X = c.Item("21").Total - c.Item("EX21").Total
				A = (X / 365) * DIAS
				B = SUELDO + A
				IUSP086_21.CalculoReglamento113SinSubsEmp_(B)

				C_ = IUSP086_21.ISPT - IUSP086_27.ISPT
				If A <> 0 Then
					D = C_ / A
					ISPT_086_21 = X * D
				Else
					ISPT_086_21 = 0
				End If

			Else
				ISPT_086_21 = 0
			End If

			If c.Item("29").Reglamento = 86 Then
				Dim X, A, B, C_, D As Double

				' Concept 29 uses its full Total with no exempt part and recalculates the
				' IUSP086_21 instance for its own base.
				X = c.Item("29").Total
				A = (X / 365) * DIAS
				B = SUELDO + A
				IUSP086_21.CalculoReglamento113SinSubsEmp_(B)
				C_ = IUSP086_21.ISPT - IUSP086_27.ISPT

				If A <> 0 Then
					D = C_ / A
					ISPT_086_29 = X * D
				Else
					ISPT_086_29 = 0
				End If

			Else
				ISPT_086_29 = 0
			End If

			' A captured 51B wins; the computed sum is floored at zero.
			If c.Item("51B").Capturado Then
				c.Item("51B").Total = c.Item("51B").Cap1
			Else
				c.Item("51B").Total = ISPT_086_30 + ISPT_086_21 + ISPT_086_29
				If c.Item("51B").Total < 0 Then
					c.Item("51B").Total = 0
				End If
			End If

			' Special periods without IsEspecial2 clear the regular tax concepts; this only takes
			' effect if it runs after the tax methods, which would otherwise write them again.
			If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
				c.Item("51A").Total = 0
				c.Item("51").Total = 0
				c.Item("IMP1").Total = 0
				c.Item("CRED").Total = 0
			End If
		Catch ex As Exception
			MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
		End Try
	End Function
	'Funciones propias de Cliente

	Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTO As CLS_CONCEPTO
			CONCEPTO = mCONCEPTOS.Item("51D")
			' Captured with Cap3 = 0 gives Cap1; any other Cap3 gives 0.01; uncaptured 51D is left
			' unchanged.
			If CONCEPTO.Capturado Then
				If CONCEPTO.Cap3 = 0 Then
					CONCEPTO.Total = CONCEPTO.Cap1
				Else
					CONCEPTO.Total = 0.01
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
		End Try
	End Function
End Class
