' Calculates payroll concepts for attendance and productivity bonuses, gasoline vouchers,
' savings-fund contributions and interest, and savings-fund refunds and liquidations. Each method
' works on one concept code in the shared CLS_COLLECTION_CONCEPTOS. When Capturado is set, it
' takes the manually entered Cap1, Cap2 or Cap3. Otherwise it derives the total from the worker,
' the period, other concepts, annual accumulations or balances. Most methods then add their total
' to an accumulator (PGR1, or PSGR for 42) and split it into Exento and Gravado. Call order
' matters: 41B reads 40B, 41C overwrites 40B, 43 and 43A read 71, and 44Z consumes and zeroes 44,
' 44A and 28. Each error is only shown in a message box, so the collection can be left partly
' updated.
Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO

	''' <summary>
	''' When captured, the total is Cap2 if it is nonzero, otherwise Cap1; when not captured,
	''' whatever Total already holds is kept and built upon.
	''' </summary>
	Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			With mCONCEPTOS

				If .Item("41A").Capturado = True Then
					If Not .Item("41A").Cap2 = 0 Then
						.Item("41A").Total = .Item("41A").Cap2
					Else
						.Item("41A").Total = .Item("41A").Cap1
					End If
				End If

				' Bonuses depend on the three characters at position 5 of the trimmed position
				' key, so "ABCD610X" gives "610" and adds 150; a key shorter than five characters
				' yields an empty slice and no bonus.
				If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then
					If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or _
					Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or _
					Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
						.Item("41A").Total += 100
					End If
					If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or _
					   Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
						.Item("41A").Total += 150
					End If
					If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or _
					   Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or _
					   Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or _
					   Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or _
					   Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or _
					   Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
						.Item("41A").Total += 80
					End If
				End If
				' 53E is overwritten with the final 41A amount, while PGR1 is incremented, so
				' running this method twice counts 41A twice in PGR1.
				.Item("53E").Total = .Item("41A").Total
				.Item("PGR1").Total += .Item("41A").Total
				' With Exento fixed at zero, the whole 41A amount is taxable.
				.Item("41A").Exento = 0
				.Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' Only company 005 with branch 005 gets a derived value, copied from concept 40B's captured
	''' Cap1; other uncaptured workers keep the existing Total.
	''' </summary>
	Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS

				If .Item("41B").Capturado = True Then
					.Item("41B").Total = .Item("41B").Cap1
				Else
					If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
						.Item("41B").Total = .Item("40B").Cap1
					End If
				End If
				.Item("PGR1").Total += .Item("41B").Total
				.Item("41B").Exento = 0
				.Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' Concept 40B is set to the same amount in both branches, so this must run after anything else
	''' that fills 40B, or that value is lost.
	''' </summary>
	Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim diferencia As Double
		Try
			With mCONCEPTOS

				If .Item("41C").Capturado = True Then
					' Cap1 is treated as a count multiplied by the daily wage: Cap1 2 with a daily
					' wage of 300 gives 600 for both 41C and 40B.
					.Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario()
					.Item("40B").Total = .Item("41C").Total
					.Item("40B").Exento = 0
					.Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
				Else
					If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or _
					   mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

						.Item("41C").Total = mTRABAJADOR.SueldoDiario
						' Any nonzero difference, positive or negative, or any nonzero DIASR,
						' cancels the bonus; DAUS 2 with DIASO 2 and DIASR 0 keeps one daily wage.
						diferencia = .Item("DAUS").Total - .Item("DIASO").Total
						If Not diferencia = 0 Or Not .Item("DIASR").Total = 0 Then
							.Item("41C").Total = 0
						End If
						' For workers outside the qualifying filter, 40B is left untouched and 41C
						' keeps its prior Total.
						.Item("40B").Total = .Item("41C").Total
						.Item("40B").Exento = 0
						.Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
					End If
				End If
				.Item("PGR1").Total += .Item("41C").Total
				.Item("41C").Exento = 0
				.Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

			End With
		Catch ex As Exception
			MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' A captured Cap1 replaces the total; otherwise the existing Total is used as-is, added to
	''' PGR1 and made fully taxable.
	''' </summary>
	Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("41D").Capturado = True Then
					.Item("41D").Total = .Item("41D").Cap1
				End If
				.Item("PGR1").Total += .Item("41D").Total
				.Item("41D").Exento = 0
				.Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pattern as 41D: a captured Cap1 or the existing Total goes into PGR1, all of it
	''' taxable.
	''' </summary>
	Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				If .Item("41E").Capturado = True Then
					.Item("41E").Total = .Item("41E").Cap1
				End If
				.Item("PGR1").Total += .Item("41E").Total
				.Item("41E").Exento = 0
				.Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Savings-fund contribution: a captured amount, or daily wage times worked days times a rate,
	''' capped by a prorated maximum. The exempt part is limited by what remains of a monthly exempt
	''' ceiling after the accumulated EX42. MOD_CALCULO "F" zeroes concepts not flagged IsFiniquito.
	''' </summary>
	Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal MOD_CALCULO As String)

		Dim TRABAJADOR As CLS_TRABAJADORc
		Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
		Dim SDO_DEF, importeMaximo, importeExento, importe As Double
		Dim PERIODO As CLS_PERIODO
		Dim ANUALES As CLS_COLLECTION_CONCEPTOS
		Dim dias As Integer
		Dim DiasVacaciones, PorcentajeFA, dias3 As Double
		Dim DiasRND As Double = 0, DiasAusentismo As Double = 0
		Dim drANALISIS As DataRow()
		Dim cumpleCOM As Boolean
		Try
			PERIODO = mPERIODO
			TRABAJADOR = mTRABAJADOR
			mCONCEPTO = mCONCEPTOS
			ANUALES = mANUALES
			'[06/05/2015]
			'[BEGIN]FONDO AHORRO EXENTO PARA EJECUTIVOS POR ACUERDO SECRETARIA DE HACIENDA
			SDO_DEF = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			' SDO_DEF (from AplicaUma) sets the base of the maximum, while SDO_MIN (from
			' Exento_UMA) sets the base of the exempt ceiling, so the two can use different daily
			' bases.
			Dim SDO_MIN As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			DiasVacaciones = mCONCEPTO("DVAC").Total
			' In mode "F" vacation days drop out of both the maximum's day count and the computed
			' days.
			If MOD_CALCULO = "F" Then DiasVacaciones = 0
			' A base of 100 gives 100 × 30 × 10 × 0.13 = 3900 per month; prorated by /30, 15
			' counted days give a maximum of 1950.
			importeMaximo = SDO_DEF * 30 * 10 * 0.13
			importeMaximo = importeMaximo / 30 * (mCONCEPTO("DNOM").Total + DiasVacaciones + mCONCEPTO("SEPD").Total + mCONCEPTO("DPEND").Total + mCONCEPTO("DIASO").Total)

			importeExento = SDO_MIN * 30 * 10 * 0.13
			' Exempt room left this month: with a 3900 ceiling and 3000 already accumulated in
			' EX42, only 900 can be exempt; a negative remainder is floored to 0.
			importeExento -= ANUALES("EX42").AcumuladoMensual
			importeExento = IIf(importeExento <= 0, 0, importeExento)

			dias = PERIODO.Dias
			With mCONCEPTOS
				' In the captured path the whole amount becomes exempt, with neither the maximum
				' nor the exempt ceiling applied.
				If .Item("42").Capturado Then
					If Not .Item("42").Cap1 = 0 Then
						.Item("42").Total = .Item("42").Cap1

						importe = .Item("42").Total
					Else
						importe = 0
						.Item("42").Total = importe
					End If
					' For mode "F" and a concept not flagged IsFiniquito, every capture and the
					' Capturado flag are cleared, so the amount is zero.
					If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
						importe = 0
						mCONCEPTOS.Item("42").Cap1 = importe
						mCONCEPTOS.Item("42").Cap2 = importe
						mCONCEPTOS.Item("42").Cap3 = importe
						mCONCEPTOS.Item("42").Total = importe
						mCONCEPTOS.Item("42").Capturado = False
					End If
					.Item("42").Exento = importe
				Else
					'[fin]FONDO AHORRO EXENTO PARA EJECUTIVOS POR ACUERDO SECRETARIA DE HACIENDA
					If InStr(gPARAMS02.NoPagaFondoDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") Then
						' The lists are matched with surrounding commas, so they need leading and
						' trailing commas, e.g. ",304,1022,". Jumping to Salida skips every later
						' step, including PSGR and EX42, and 42 keeps its prior values.
						GoTo Salida
					End If
					If InStr(gPARAMS02.NoPagaFondoPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") Then
						GoTo Salida
					End If
					Dias3 = .Item("DVIG").Total + DiasVacaciones + .Item("SEPD").Total + .Item("DPEND").Total
					DiasRND = DiasVacaciones + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
					DiasAusentismo = .Item("DAUS").Total - .Item("DIASO").Total
					' Days = DVIG + vacations + DIASC + DPEND + SEPD − (DAUS − DIASO), floored at
					' 0: DVIG 15 with DAUS 2 and the rest zero gives 13.
					Dias3 = .Item("DVIG").Total + DiasRND - DiasAusentismo
					If Dias3 <= 0 Then Dias3 = 0

					' Only the first letter of the worker type decides the rate, so any type
					' starting with "S" uses FondoAhorroSp.
					If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
						PorcentajeFA = gPARAMS02.FondoAhorroSp
					Else
						PorcentajeFA = gPARAMS02.FondoAhorroCp
					End If

					' A daily wage of 400, 13 days and a rate of 0.13 give 676.
					importe = TRABAJADOR.SueldoDiario() * Dias3 * PorcentajeFA
					' Cap1 holds the day count here, not an amount.
					.Item("42").Cap1 = Dias3
					.Item("42").Total = importe

					If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
						importe = 0
						mCONCEPTOS.Item("42").Cap1 = importe
						mCONCEPTOS.Item("42").Cap2 = importe
						mCONCEPTOS.Item("42").Cap3 = importe
						mCONCEPTOS.Item("42").Total = importe
						mCONCEPTOS.Item("42").Capturado = False
					End If
					' The exempt part is the smaller of the capped amount and the remaining exempt
					' room: 676 against 900 left makes all 676 exempt.
					If importe > importeMaximo Then
						importe = importeMaximo
					End If
					If importe > importeExento Then
						.Item("42").Exento = importeExento
					Else
						.Item("42").Exento = importe
					End If
				End If
				' Total is rewritten with the capped amount, replacing the uncapped value stored
				' earlier, and only the taxable difference feeds PSGR.
				.Item("42").Total = importe
				.Item("EX42").Total = .Item("42").Exento
				.Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
				' Payroll type 6 clears 42 and EX42 only after PSGR has been incremented, so that
				' increment remains.
				If PERIODO.TipoNomina = 6 Then
					.Item("42").Total = 0
					.Item("EX42").Total = 0
					.Item("42").Exento = 0
					.Item("42").Gravado = 0
				End If

				'DESCUENTA DE FAC EJECUTIVO
				If mTRABAJADOR.ClaveCompania.Trim = "001" Then
					' Single quotes in the worker key are doubled to keep the DataTable filter
					' expression valid; a DBNull COMP_EJECUTIVA counts as False.
					drANALISIS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
					cumpleCOM = False
					If drANALISIS.Length > 0 Then
						cumpleCOM = IIf(Not IsDBNull(drANALISIS(0).Item("COMP_EJECUTIVA")), drANALISIS(0).Item("COMP_EJECUTIVA"), False)
					End If
					If cumpleCOM Then
						' The 42 amount is deducted from 13 only when 13 is positive, and 13 can
						' go negative if 42 is larger; all of 13 is then taxable.
						If .Item("13").Total > 0 Then
							.Item("13").Total -= .Item("42").Total
							.Item("13").Exento = 0
							.Item("13").Gravado = .Item("13").Total - .Item("13").Exento
						End If
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
		End Try
' Reached by normal completion and by both early jumps.
Salida:
	End Function
	''' <summary>
	''' The first nonzero capture wins, in the order Cap1, Cap2, Cap3; all zero gives 0. Uncaptured,
	''' Total is kept. Interest feeds no accumulator and is marked neither exempt nor taxable.
	''' </summary>
	Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
								ByVal mPERIODO As CLS_PERIODO, _
								ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
								ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
								ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
								ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mCONCEPTO As CLS_CONCEPTO
		Try
			mCONCEPTO = mCONCEPTOS.Item("42A")
			If mCONCEPTO.Capturado = True Then
				If Not mCONCEPTO.Cap1 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap1
				ElseIf Not mCONCEPTO.Cap2 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap2
				ElseIf Not mCONCEPTO.Cap3 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap3
				Else
					mCONCEPTO.Total = 0
				End If
			End If
			mCONCEPTO.Exento = 0
			mCONCEPTO.Gravado = 0
		Catch ex As Exception
			MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Concept 43 is also written by p_43_LiquidacionFondoAhorroTrabajador, so whichever of the two
	''' runs last sets its Total.
	''' </summary>
	Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			With mCONCEPTOS
				If .Item("43").Capturado = True Then
					.Item("43").Total = .Item("43").Cap1
				End If
				.Item("PGR1").Total += .Item("43").Total
				.Item("43").Exento = 0
				.Item("43").Gravado = .Item("43").Total - .Item("43").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Uncaptured, the refund is the balance of 54 when that entry exists; otherwise Total is
	''' unchanged. The whole amount is exempt and mirrored into EX44.
	''' </summary>
	Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
															ByVal mPERIODO As CLS_PERIODO, _
															ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
															ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
															ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
															ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mCONCEPTO As CLS_CONCEPTO
		Dim ANUALES As CLS_COLLECTION_CONCEPTOS
		Try
			ANUALES = mANUALES
			mCONCEPTO = mCONCEPTOS.Item("44")
			If mCONCEPTO.Capturado = True Then
				If Not mCONCEPTO.Cap1 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap1
				ElseIf Not mCONCEPTO.Cap2 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap2
				ElseIf Not mCONCEPTO.Cap3 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap3
				Else
					mCONCEPTO.Total = 0
				End If
			Else
				If Not mSALDOS("54") Is Nothing Then
					mCONCEPTO.Total = mSALDOS.Item("54").Saldo
				End If
			End If
			mCONCEPTOS.Item("EX44").Total = mCONCEPTO.Total
			mCONCEPTO.Exento = mCONCEPTO.Total
			mCONCEPTO.Gravado = 0
		Catch ex As Exception
			MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Mirror of 44 for the company share: captured values, else the balance of 54A, with the
	''' entire amount exempt and copied to EX44A.
	''' </summary>
	Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
														ByVal mPERIODO As CLS_PERIODO, _
														ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
														ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
														ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
														ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mCONCEPTO As CLS_CONCEPTO
		Dim ANUALES As CLS_COLLECTION_CONCEPTOS
		Try
			ANUALES = mANUALES
			mCONCEPTO = mCONCEPTOS.Item("44A")
			If mCONCEPTO.Capturado = True Then
				If Not mCONCEPTO.Cap1 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap1
				ElseIf Not mCONCEPTO.Cap2 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap2
				ElseIf Not mCONCEPTO.Cap3 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap3
				Else
					mCONCEPTO.Total = 0
				End If
			Else
				If Not mSALDOS("54A") Is Nothing Then
					mCONCEPTO.Total = mSALDOS.Item("54A").Saldo
				End If
			End If
			mCONCEPTOS.Item("EX44A").Total = mCONCEPTO.Total
			mCONCEPTO.Exento = mCONCEPTO.Total
			mCONCEPTO.Gravado = 0
		Catch ex As Exception
			MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Uncaptured, the result is the annual accumulation of 54 minus half of 71's total. Division
	''' binds first, so 10000 and 2000 give 10000 − 1000 = 9000. Exento and Gravado are not set.
	''' </summary>
	Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
														   ByVal mPERIODO As CLS_PERIODO, _
														   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
														   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
														   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
														   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mCONCEPTO As CLS_CONCEPTO
		Try

			mCONCEPTO = mCONCEPTOS.Item("43")
			If mCONCEPTO.Capturado = True Then
				If Not mCONCEPTO.Cap1 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap1
				ElseIf Not mCONCEPTO.Cap2 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap2
				ElseIf Not mCONCEPTO.Cap3 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap3
				Else
					mCONCEPTO.Total = 0
				End If
			Else
				mCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
			End If
		Catch ex As Exception
			MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)

		End Try

	End Function
	''' <summary>
	''' Same calculation with 54A: an annual 8000 and 71 at 2000 give 7000.
	''' </summary>
	Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
														 ByVal mPERIODO As CLS_PERIODO, _
														 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
														 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
														 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
														 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim mCONCEPTO As CLS_CONCEPTO
		Try

			mCONCEPTO = mCONCEPTOS.Item("43A")
			If mCONCEPTO.Capturado = True Then
				If Not mCONCEPTO.Cap1 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap1
				ElseIf Not mCONCEPTO.Cap2 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap2
				ElseIf Not mCONCEPTO.Cap3 = 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap3
				Else
					mCONCEPTO.Total = 0
				End If
			Else
				' This uses the formula of concept 43, with the company accumulation 54A.
				mCONCEPTO.Total = mCONCEPTOS.Item("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
			End If
		Catch ex As Exception
			MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Captured with all three captures zero leaves Total as it was, since there is no final else.
	''' </summary>
	Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										   ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("44Z").Capturado = True Then
					If Not .Item("44Z").Cap1 = 0 Then
						.Item("44Z").Total = .Item("44Z").Cap1
					ElseIf Not .Item("44Z").Cap2 = 0 Then
						.Item("44Z").Total = .Item("44Z").Cap2
					ElseIf Not .Item("44Z").Cap3 = 0 Then
						.Item("44Z").Total = .Item("44Z").Cap3
					End If
				Else
					' Combines both refunds and concept 28, e.g. 5000 + 5000 + 300 = 10300, so 44,
					' 44A and 28 must be computed before this runs.
					.Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
				End If
				' The three source totals are zeroed even when 44Z was captured, so the amounts
				' appear only under 44Z; their Exento values and EX44/EX44A are left as set.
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
End Class
