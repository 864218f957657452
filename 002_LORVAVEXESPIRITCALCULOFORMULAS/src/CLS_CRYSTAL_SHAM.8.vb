' Computes the income-tax, subsidy, credit and VAT concepts of one payroll run for one worker,
' writing the results into the Total, Exento, Gravado and Saldo fields of the concept collection
' passed in. Each formula reads other concepts by key and derives an amount from tax-table rows or
' CLS_IMPUESTOS. Most formulas then let a non-zero captured value (Cap1, then Cap2, then Cap3)
' replace the computed amount. The formulas share state only through that collection, so call
' order matters: d_51_ISPT_SA_ fills IMP1, SUBS, SUBN, CRED, 51 and 51A, the regulation-86 method
' can zero some of those again, and 51F is derived from 51J. Any exception is shown in a message
' box naming the formula and is then swallowed, so concepts written before the failure keep their
' new values.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.DATOS

Partial Public Class CLS_CRYSTAL_SHAM
	Implements I_FORMULARIO

#Region "FORMULAS ISN"
	''' <summary>
	''' FORMULA ISPT SUELDOS Y SALARIOS
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <remarks></remarks>
	Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
					  ByVal mPERIODO As CLS_PERIODO,
					  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim TRABAJADOR As CLS_TRABAJADORc
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim PGR1, LI, EXC, CF, SUBS, CRED_EMPL_OTRO, ISPT, DiasProyecta, DNOM, DPEND As Double
			Dim LI2, CF2, EXC2 As Double
			Dim TB_ISPT, TB_SUBS, TB_CRED As CLS_TABLAS_IMPUESTOS
			Dim PERIODO As CLS_PERIODO

			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			PERIODO = mPERIODO

			DiasProyecta = gPARAMS02.DiasProyecta
			' The projection uses a fixed 30.4166 days, roughly 365/12, to scale amounts between
			' the days actually paid and a monthly base.
			DiasProyecta = 30.4166
			DNOM = CONCEPTOS.Item("DNOM").Total
			DPEND = CONCEPTOS.Item("DPEND").Total
			' Pending days count as paid days, so the projection divides by DNOM plus DPEND; if
			' both are zero, Double division gives infinity or NaN instead of raising an error.
			DNOM = DNOM + DPEND
			' Example: a PGR1 total of 5000 over 15 days projects to 5000 / 15 * 30.4166 =
			' 10138.87 as the monthly taxable base.
			PGR1 = CONCEPTOS.Item("PGR1").Total / DNOM * DiasProyecta

			'----------------------------------------------------------------------------------------------------------------------------------------
			'PRELIMINARES
			If CONCEPTOS.Item("PGR1").Cap1 <> 0 Then
				' The first non-zero captured amount replaces the PGR1 total, and the monthly base
				' is projected again from it. Capturado is not consulted here, and when all three
				' captures are zero the computed projection stands.
				CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
				PGR1 = CONCEPTOS.Item("PGR1").Total / DNOM * DiasProyecta
			Else
				If CONCEPTOS.Item("PGR1").Cap2 <> 0 Then
					CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap2
					PGR1 = CONCEPTOS.Item("PGR1").Total / DNOM * DiasProyecta
				Else
					If CONCEPTOS.Item("PGR1").Cap3 <> 0 Then
						CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap3
						PGR1 = CONCEPTOS.Item("PGR1").Total / DNOM * DiasProyecta
					End If
				End If
			End If
			' The projected monthly base picks one row from each of the three tables; only
			' CuotaFija is used from the credit row.
			TB_ISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
			TB_SUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
			TB_CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

			'CALCULO PROPIO DE I.S.P.T.
			LI = TB_ISPT.LimiteInferior
			CF = TB_ISPT.CuotaFija
			EXC = TB_ISPT.Excedente / 100
			' Example with a row of lower limit 10000, rate 20 and fixed fee 1000: (10138.87 -
			' 10000) * 0.20 + 1000 = 1027.77 of monthly tax.
			ISPT = ((PGR1 - LI) * EXC) + CF
			' The monthly tax is brought back to the days paid: 1027.77 / 30.4166 * 15 = 506.85
			' for the example above.
			CONCEPTOS.Item("IMP1").Total = ISPT / DiasProyecta * DNOM

			' A captured IMP1 replaces the computed tax only when the concept is flagged
			' Capturado, using the first non-zero of Cap1, Cap2, Cap3.
			If CONCEPTOS.Item("IMP1").Capturado Then
				If CONCEPTOS.Item("IMP1").Cap1 <> 0 Then
					CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
				Else
					If CONCEPTOS.Item("IMP1").Cap2 <> 0 Then
						CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap2
					Else
						If CONCEPTOS.Item("IMP1").Cap3 <> 0 Then
							CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap3
						End If
					End If
				End If
			End If

			'CALCULO DE SUBSIDIOS
			LI2 = TB_SUBS.LimiteInferior
			CF2 = TB_SUBS.CuotaFija
			EXC2 = TB_SUBS.Excedente / 100
			' The excess over the subsidy row's lower limit is multiplied by both the ISPT rate
			' EXC and the subsidy rate EXC2, the subsidy fixed fee is added, and the sum is scaled
			' by gPARAMS02.FactorSubcidio. SUBN receives the unscaled remainder, so SUBS plus SUBN
			' equals the unscaled subsidy once both are converted back to paid days.
			SUBS = (((PGR1 - LI2) * EXC * EXC2) + CF2) * gPARAMS02.FactorSubcidio
			CONCEPTOS.Item("SUBS").Total = SUBS / DiasProyecta * DNOM
			CONCEPTOS.Item("SUBN").Total = ((((PGR1 - LI2) * EXC * EXC2) + CF2) - SUBS) / DiasProyecta * DNOM

			'CALCULO DE CREDITO
			CF = TB_CRED.CuotaFija
			CRED_EMPL_OTRO = CF
			' The credit is the fixed fee of the credit row, prorated from the monthly base to the
			' days paid like the tax.
			CONCEPTOS.Item("CRED").Total = CRED_EMPL_OTRO / DiasProyecta * DNOM

			If CONCEPTOS.Item("CRED").Cap1 <> 0 Then
				CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
			Else
				If CONCEPTOS.Item("CRED").Cap2 <> 0 Then
					CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap2
				Else
					If CONCEPTOS.Item("CRED").Cap3 <> 0 Then
						CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap3
					End If
				End If
			End If

			'-----------------------------------------
			'AJUSTE FINAL
			Dim RES_ISPT As Double
			' Net tax is IMP1 minus subsidy and credit, after any captured overrides; for example,
			' 500 - (100 + 50) = 350.
			RES_ISPT = CONCEPTOS.Item("IMP1").Total - (CONCEPTOS.Item("SUBS").Total + CONCEPTOS.Item("CRED").Total)

			' A positive net goes to 51 and a negative net goes to 51A as a negative amount (IMP1
			' 100 against 150 of subsidy and credit gives 51A = -50). A net of exactly zero leaves
			' both at zero.
			If RES_ISPT > 0 Then
				CONCEPTOS.Item("51").Total = RES_ISPT
				CONCEPTOS.Item("51A").Total = 0
			Else
				CONCEPTOS.Item("51").Total = 0
				CONCEPTOS.Item("51A").Total = RES_ISPT
			End If

			' Concept 51 honours captures only when flagged Capturado, whereas 51A below takes any
			' non-zero capture regardless of the flag.
			If CONCEPTOS.Item("51").Capturado Then
				If CONCEPTOS.Item("51").Cap1 <> 0 Then
					CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
				Else
					If CONCEPTOS.Item("51").Cap2 <> 0 Then
						CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2
					Else
						If CONCEPTOS.Item("51").Cap3 <> 0 Then
							CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
						End If
					End If
				End If
			End If

			If CONCEPTOS.Item("51A").Cap1 <> 0 Then
				CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
			Else
				If CONCEPTOS.Item("51A").Cap2 <> 0 Then
					CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
				Else
					If CONCEPTOS.Item("51A").Cap3 <> 0 Then
						CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
					End If
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' REGLAMENTO PARTE DEACHO Y PROPORCIONAL
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <remarks></remarks>
	Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
							ByVal mPERIODO As CLS_PERIODO, _
							  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim EXENTO, EXENTO_PP, VALOR_P, Sueldo As Double
			Dim CalculosImpuestos As New CLS_IMPUESTOS
			Dim CalculosImpuestos_Comp As New CLS_IMPUESTOS
			Dim CalculosImpuestos_PP As New CLS_IMPUESTOS
			Dim Dias As Integer
			Dim IMPUESTO_OTROS_INGRESOS86, IMPUESTO_COMP_INGRESOS86, IMPUESTO_30PTR_DES_INGRESOS86, ISPT_PP, CUOTA_DIARIA As Double

			CONCEPTOS = mCONCEPTOS
			IMPUESTO_OTROS_INGRESOS86 = 0
			IMPUESTO_COMP_INGRESOS86 = 0
			IMPUESTO_30PTR_DES_INGRESOS86 = 0
			' A fixed 30-day month is used both for the base salary and for prorating annual
			' amounts as amount / 365 * 30.
			Dias = 30
			Sueldo = mTRABAJADOR.SueldoDiario * Dias

			' The tax on salary alone is the reference; each block below measures the extra tax
			' that a prorated exempt amount adds on top of it.
			CalculosImpuestos.CalculoReglamento113_(Sueldo)
			' For concept 30 under regulation 86, a captured 51B wins first. Otherwise a captured
			' 51D with Cap3 = 1 supplies Cap1. Otherwise the tax is computed. A captured 51D with
			' any other Cap3 leaves this part at zero.
			If CONCEPTOS.Item("30").Reglamento = 86 Then
				If CONCEPTOS.Item("51B").Capturado Then
					IMPUESTO_COMP_INGRESOS86 = CONCEPTOS.Item("51B").Cap1
				Else
					If CONCEPTOS.Item("51D").Capturado Then
						If CONCEPTOS.Item("51D").Cap3 = 1 Then
							IMPUESTO_COMP_INGRESOS86 = CONCEPTOS.Item("51D").Cap1
						End If
					Else
						' Example: 30 total 4000 with EX30 350 gives 3650; prorated that is 3650 /
						' 365 * 30 = 300. If the added tax is 60, the rate is 60 / 300 = 0.2, and
						' the annual amount is taxed 3650 * 0.2 = 730.
						EXENTO = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("EX30").Total
						EXENTO_PP = EXENTO / 365 * Dias
						VALOR_P = Sueldo + EXENTO_PP
						CalculosImpuestos_Comp.CalculoReglamento113_(VALOR_P)
						ISPT_PP = CalculosImpuestos_Comp.ISPT - CalculosImpuestos.ISPT
						' A zero prorated amount would make the rate a division by zero, so the
						' tax is set to zero instead.
						If EXENTO_PP <> 0 Then
							CUOTA_DIARIA = ISPT_PP / EXENTO_PP
							IMPUESTO_COMP_INGRESOS86 = EXENTO * CUOTA_DIARIA
						Else
							IMPUESTO_COMP_INGRESOS86 = 0
						End If
					End If
				End If
			Else
				IMPUESTO_COMP_INGRESOS86 = 0
			End If

			' Concept 21 uses the same marginal-rate method, with EX21 as the part subtracted from
			' its total.
			If CONCEPTOS.Item("21").Reglamento = 86 Then
				EXENTO = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("EX21").Total
				EXENTO_PP = EXENTO / 365 * Dias
				VALOR_P = Sueldo + EXENTO_PP
				CalculosImpuestos_PP.CalculoReglamento113_(VALOR_P)
				ISPT_PP = CalculosImpuestos_PP.ISPT - CalculosImpuestos.ISPT
				If EXENTO_PP <> 0 Then
					CUOTA_DIARIA = ISPT_PP / EXENTO_PP
					IMPUESTO_30PTR_DES_INGRESOS86 = EXENTO * CUOTA_DIARIA
				Else
					IMPUESTO_30PTR_DES_INGRESOS86 = 0
				End If
			Else
				IMPUESTO_30PTR_DES_INGRESOS86 = 0
			End If

			' Concept 29 uses its whole total as the amount, with no separate part subtracted.
			If CONCEPTOS.Item("29").Reglamento = 86 Then
				EXENTO = CONCEPTOS.Item("29").Total
				EXENTO_PP = EXENTO / 365 * Dias
				VALOR_P = Sueldo + EXENTO_PP
				' The same CLS_IMPUESTOS instance used for concept 21 is recalculated here, and
				' its ISPT is read right after this call.
				CalculosImpuestos_PP.CalculoReglamento113_(VALOR_P)
				ISPT_PP = CalculosImpuestos_PP.ISPT - CalculosImpuestos.ISPT
				If EXENTO_PP <> 0 Then
					CUOTA_DIARIA = ISPT_PP / EXENTO_PP
					IMPUESTO_OTROS_INGRESOS86 = EXENTO * CUOTA_DIARIA
				Else
					IMPUESTO_OTROS_INGRESOS86 = 0
				End If
			Else
				IMPUESTO_OTROS_INGRESOS86 = 0
			End If

			'-------------------------------------------------------------------------------------------------------------------
			'Asigna resultado
			If CONCEPTOS.Item("51B").Capturado Then
				CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap1
			Else
				CONCEPTOS.Item("51B").Total = IMPUESTO_COMP_INGRESOS86 + IMPUESTO_30PTR_DES_INGRESOS86 + IMPUESTO_OTROS_INGRESOS86
				If CONCEPTOS.Item("51B").Total < 0 Then
					CONCEPTOS.Item("51B").Total = 0
				End If
			End If
			'-------------------------------------------------------------------------------------------------------------------

			If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
				CONCEPTOS.Item("51A").Total = 0
				CONCEPTOS.Item("51").Total = 0
				CONCEPTOS.Item("IMP1").Total = 0
				CONCEPTOS.Item("CRED").Total = 0
			End If

		Catch ex As Exception
			MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' REGLAMENTO PARTE PROPORCIONAL EN BASE AL PG3
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <param name="mSALDOS"></param>
	''' <remarks></remarks>
	Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
							ByVal mPERIODO As CLS_PERIODO, _
							ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
							ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		Try
			Dim Sueldo, PGR3 As Double
			Dim Dias As Integer
			Dim BaseAnterior As Double = 0
			Dim ISPT_PGR3 As Double
			Dim Concepto As CLS_CONCEPTO
			Dim CalculosImpuestos As New CLS_IMPUESTOS

			' When 51C is captured, the first non-zero of Cap1, Cap2, Cap3 is used. Unlike most
			' formulas here, all-zero captures set the total to 0.
			Concepto = mCONCEPTOS.Item("51C")
			If Concepto.Capturado Then
				If Concepto.Cap1 <> 0 Then
					Concepto.Total = Concepto.Cap1
				Else
					If Concepto.Cap2 <> 0 Then
						Concepto.Total = Concepto.Cap2
					Else
						If Concepto.Cap3 <> 0 Then
							Concepto.Total = Concepto.Cap3
						Else
							Concepto.Total = 0
						End If
					End If
				End If
			Else
				' The number of days comes from the calendar month of the period's start date, so
				' a 31-day month with a daily salary of 500 gives Sueldo 15500.
				Dias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
				Sueldo = mTRABAJADOR.SueldoDiario * Dias
				CalculosImpuestos.CalculoReglamento113_(Sueldo)
				' The effective tax rate on the monthly salary; a zero daily salary makes this 0 /
				' 0, which is NaN.
				BaseAnterior = CalculosImpuestos.ISPT / Sueldo
				PGR3 = mCONCEPTOS.Item("PGR3").Total
				' The PGR3 amount is taxed at that effective rate: tax 1550 on 15500 is a rate of
				' 0.1, so a PGR3 of 2000 yields 200.
				ISPT_PGR3 = PGR3 * BaseAnterior
				Concepto.Total = ISPT_PGR3
			End If

		Catch ex As Exception
			MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
		End Try
	End Function
	Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
							  ByVal mPERIODO As CLS_PERIODO, _
							  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
							  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
							  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
							  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim Concepto As CLS_CONCEPTO
			' A captured 51D with Cap3 zero takes Cap1; with Cap3 non-zero the total is set to
			' 0.01 instead. d_51x_REGLAMENTO_86_ reads 51D with Cap3 = 1 and uses its Cap1 as the
			' compensation tax. An uncaptured 51D keeps whatever total it already had.
			Concepto = mCONCEPTOS.Item("51D")
			If Concepto.Capturado Then
				If Concepto.Cap3 = 0 Then
					Concepto.Total = Concepto.Cap1
				Else
					Concepto.Total = 0.01 'Mentiritas
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
		End Try
	End Function
#End Region

	''' <summary>
	''' COMPLEMENTO DE AJUSTE REGLAMENTO 86 ISPT
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <remarks></remarks>
	Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
						   ByVal mPERIODO As CLS_PERIODO, _
						   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' No Capturado check here: the first non-zero capture replaces the 51B total, and when
			' all are zero the total is left as is.
			If CONCEPTOS.Item("51B").Cap1 <> 0 Then
				CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap1
			Else
				If CONCEPTOS.Item("51B").Cap2 <> 0 Then
					CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap2
				Else
					If CONCEPTOS.Item("51B").Cap3 <> 0 Then
						CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap3
					End If
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' CREDITO AL SALARIO APLICADO O APLICADOS EN OTROS PERIODOS
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <remarks></remarks>
	Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
							   ByVal mPERIODO As CLS_PERIODO, _
							   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
							   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		Try
			' A captured 51C takes only Cap1, and falls back to 0 when Cap1 is zero; Cap2 and Cap3
			' are ignored.
			If mCONCEPTOS.Item("51C").Capturado Then
				If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
					mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
				Else
					mCONCEPTOS.Item("51C").Total = 0
				End If
			Else
				' Without captures, 51C is recovered from outstanding balances; a Nothing balance
				' collection leaves the concept untouched.
				If Not mSALDOS Is Nothing Then
					Dim Monto As Double
					Dim Saldo As CLS_SALDOS
					For Each Saldo In mSALDOS
						If Saldo.ClaveConcepto = "51C" Then
							' Monto is what would remain after this period's discount. Balance 300
							' with discount 100 adds 100 and leaves 200 pending; balance 80 with
							' discount 100 adds the 80 and leaves 0.
							Monto = Saldo.Saldo - Saldo.Descuento
							With mCONCEPTOS.Item("51C")
								' Total is increased rather than assigned, so an amount already in
								' 51C, for example from d_51xx_REGLAMENTO_79_, is kept, and
								' several 51C balances accumulate.
								.Total += IIf(Monto > 0, Saldo.Descuento, Saldo.Saldo)
								' The pending saldo is overwritten for each matching balance, so
								' with several 51C balances only the last one's remainder is kept.
								mCONCEPTOS.Item("51C").Saldo = IIf(Monto > 0, Monto, 0)
							End With
						End If
					Next
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' COMPLEMENTO DEL CREDITO AL SALARIO O SUBSIDIO PARA EL EMPLEO PAGADO
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <remarks></remarks>
	Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										  ByVal mPERIODO As CLS_PERIODO, _
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
										  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
										  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
										  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' The first non-zero capture replaces the 51E total regardless of Capturado; with all
			' captures zero the total is left unchanged.
			If CONCEPTOS.Item("51E").Cap1 <> 0 Then
				CONCEPTOS.Item("51E").Total = CONCEPTOS.Item("51E").Cap1
			Else
				If CONCEPTOS.Item("51E").Cap2 <> 0 Then
					CONCEPTOS.Item("51E").Total = CONCEPTOS.Item("51E").Cap2
				Else
					If CONCEPTOS.Item("51E").Cap3 <> 0 Then
						CONCEPTOS.Item("51E").Total = CONCEPTOS.Item("51E").Cap3
					End If
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' APLICABLE A ART. 174 RLISR2014
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <param name="mANUALES"></param>
	''' <param name="mSALDOS"></param>
	''' <param name="mTIEMPoEXTRA"></param>
	''' <remarks></remarks>
	Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
										  ByVal mPERIODO As CLS_PERIODO, _
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
										  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
										  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
										  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' Only a captured 51B is changed, taking Cap1 even when it is zero; exempt and taxed
			' parts are zeroed on every call.
			If CONCEPTOS.Item("51B").Capturado Then
				CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap1
			End If
			CONCEPTOS.Item("51B").Exento = 0
			CONCEPTOS.Item("51B").Gravado = 0

		Catch ex As Exception
			MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' APLICABLE A Articulo 8 de la Ley del Impuesto sobre la Renta: menos Art. 93 frac XIV
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <param name="mANUALES"></param>
	''' <param name="mSALDOS"></param>
	''' <param name="mTIEMPoEXTRA"></param>
	''' <remarks></remarks>
	Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									  ByVal mPERIODO As CLS_PERIODO, _
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
									  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
									  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
									  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' Same handling as 51B, applied to 51C: a captured Cap1 replaces the total, and both
			' the exempt and taxed parts are set to zero.
			If CONCEPTOS.Item("51C").Capturado Then
				CONCEPTOS.Item("51C").Total = CONCEPTOS.Item("51C").Cap1
			End If
			CONCEPTOS.Item("51C").Exento = 0
			CONCEPTOS.Item("51C").Gravado = 0

		Catch ex As Exception
			MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' APLICABLE AL ARTICULO 8 de la LISR: menos Art 93 FRAC XIV
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <param name="mANUALES"></param>
	''' <param name="mSALDOS"></param>
	''' <param name="mTIEMPoEXTRA"></param>
	''' <remarks></remarks>
	Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									  ByVal mPERIODO As CLS_PERIODO, _
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
									  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
									  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
									  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' A captured 51D takes Cap1 outright here, with no Cap3 test, unlike
			' d_51D_AjusteAnualIspt, which sets 0.01 when Cap3 is non-zero.
			If CONCEPTOS.Item("51D").Capturado Then
				CONCEPTOS.Item("51D").Total = CONCEPTOS.Item("51D").Cap1
			End If
			CONCEPTOS.Item("51D").Exento = 0
			CONCEPTOS.Item("51D").Gravado = 0

		Catch ex As Exception
			MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Ajuste de impuestos por Crédito al Salario provisionalmente Sin fecha A continuación trabajar con periodo incial del mes y final del mes
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <param name="mANUALES"></param>
	''' <param name="mSALDOS"></param>
	''' <param name="mTIEMPoEXTRA"></param>
	''' <remarks></remarks>
	Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									  ByVal mPERIODO As CLS_PERIODO, _
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
									  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
									  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
									  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' A captured 51E takes Cap1 even when it is zero, unlike
			' d_51E_ComplementoSubsidioEmpleo, which keeps the total on a zero Cap1.
			If CONCEPTOS.Item("51E").Capturado Then
				CONCEPTOS.Item("51E").Total = CONCEPTOS.Item("51E").Cap1
			End If
			CONCEPTOS.Item("51E").Exento = 0
			CONCEPTOS.Item("51E").Gravado = 0

		Catch ex As Exception
			MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' SE aplica a los pagos de honorarios asimilados al salario y ala de actividades empreriales y profesionales se calcula normal
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <param name="mANUALES"></param>
	''' <param name="mSALDOS"></param>
	''' <param name="mTIEMPoEXTRA"></param>
	''' <remarks></remarks>
	Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
								  ByVal mPERIODO As CLS_PERIODO, _
								  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
								  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
								  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
								  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim PERIODO As CLS_PERIODO = mPERIODO
			Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
			' A flat 10 percent of the 01A total with no capture override; for example, 1000
			' yields 100.
			Dim TOTAL_HONORARIOS As Double = CONCEPTOS.Item("01A").Total
			Dim ISPT_HONORARIOS As Double = TOTAL_HONORARIOS * 0.1
			CONCEPTOS.Item("51G").Total = ISPT_HONORARIOS

		Catch ex As Exception
			MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' SE aplica a los pagos de SALARIOS  ASIMILADOS AL SALARIO
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <param name="mANUALES"></param>
	''' <param name="mSALDOS"></param>
	''' <param name="mTIEMPoEXTRA"></param>
	''' <remarks></remarks>
	Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
							ByVal mPERIODO As CLS_PERIODO, _
							  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
							  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
							  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
							  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' A captured 51H replaces its total with Cap1, and its exempt and taxed parts are
			' cleared whether or not it is captured.
			If CONCEPTOS.Item("51H").Capturado Then
				CONCEPTOS.Item("51H").Total = CONCEPTOS.Item("51H").Cap1
			End If
			CONCEPTOS.Item("51H").Exento = 0
			CONCEPTOS.Item("51H").Gravado = 0

		Catch ex As Exception
			MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Se aplica a pagos de jubilados donde exista subsidio al empleo pagado erradamente
	''' </summary>
	''' <param name="mTRABAJADOR"></param>
	''' <param name="mPERIODO"></param>
	''' <param name="mCONCEPTOS"></param>
	''' <param name="mANUALES"></param>
	''' <param name="mSALDOS"></param>
	''' <param name="mTIEMPoEXTRA"></param>
	''' <remarks></remarks>
	Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
							  ByVal mPERIODO As CLS_PERIODO, _
							  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
							  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
							  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
							  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' A captured 51I takes Cap1; the exempt and taxed parts are reset to zero either way.
			If CONCEPTOS.Item("51I").Capturado Then
				CONCEPTOS.Item("51I").Total = CONCEPTOS.Item("51I").Cap1
			End If
			CONCEPTOS.Item("51I").Exento = 0
			CONCEPTOS.Item("51I").Gravado = 0
		Catch ex As Exception
			MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
		End Try
	End Function

	Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
							  ByVal mPERIODO As CLS_PERIODO, _
							  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
							  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
							  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
							  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			If CONCEPTOS.Item("51J").Capturado Then
				CONCEPTOS.Item("51J").Total = CONCEPTOS.Item("51J").Cap1
			Else
				' Without a capture, the tax is 16 percent of 01A stored as a negative amount, so
				' 01A of 1000 gives -160.
				CONCEPTOS.Item("51J").Total = CONCEPTOS.Item("01A").Total * 0.16 * -1
			End If
			CONCEPTOS.Item("51J").Exento = 0
			CONCEPTOS.Item("51J").Gravado = 0

		Catch ex As Exception
			MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
		End Try
	End Function
	Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
							  ByVal mPERIODO As CLS_PERIODO, _
							  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
							  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
							  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
							  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			If CONCEPTOS.Item("51F").Capturado Then
				CONCEPTOS.Item("51F").Total = CONCEPTOS.Item("51F").Cap1
			Else
				' Two thirds of 51J with the sign flipped, so -160 becomes 106.67. This reads
				' 51J's current total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first in the same
				' pass.
				CONCEPTOS.Item("51F").Total = CONCEPTOS.Item("51J").Total / 3 * 2 * -1
			End If
			CONCEPTOS.Item("51F").Exento = 0
			CONCEPTOS.Item("51F").Gravado = 0

		Catch ex As Exception
			MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
		End Try
	End Function


End Class
