' These functions compute payroll concept amounts for one worker in one period. Each reads and
' writes entries of a shared concept collection keyed by code, and results flow only through those
' entries. Most follow one pattern: a captured value (Cap1, Cap2, Cap3) overrides the calculation,
' the total is added to the "PGR1" accumulator where that applies, and Gravado is set to Total
' minus Exento. Several functions rely on entries filled earlier: 41C writes "40B", 42 reads day
' counts such as "DNOM", "DVIG" and "DAUS", and 44Z sums and then clears 44, 44A and 28. Any
' exception is shown in a message box, and the writes already made stay in place.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_MOS
	Implements I_FORMULARIO
	
	
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'PREMIO POR ASISTENCIA (PARA MOS)
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		
		Dim TCONCEPTO As CLS_COLLECTION_CONCEPTOS
		Dim Trab As CLS_TRABAJADORc
		Dim Per As CLS_PERIODO
		
		Try
			
			TCONCEPTO = mCONCEPTOS
			Trab = mTRABAJADOR
			Per = mPERIODO
			
			
			' A nonzero Cap2 takes precedence over Cap1. When the concept is not captured, Total
			' keeps whatever value it already had.
			If TCONCEPTO.[Item]("41A").Capturado Then
				If TCONCEPTO.[Item]("41A").Cap2 <> 0 Then
					TCONCEPTO.[Item]("41A").Total = TCONCEPTO.[Item]("41A").Cap2
				Else
					TCONCEPTO.[Item]("41A").Total = TCONCEPTO.[Item]("41A").Cap1
				End If
			End If
			
			' Month-end extra for company "012", keyed on characters 5 to 7 of the trimmed
			' position code. For example, "ABCD605X" yields "605", which adds 100. The three
			' groups share no codes, so at most one amount is added on top of the existing total.
			If Trab.ClaveCompania.Trim = "012" And Per.IsMesFin Then
				If Mid(Trab.ClavePuesto.Trim, 5, 3) = "605" Or Mid(Trab.ClavePuesto.Trim, 5, 3) = "615" Or Mid(Trab.ClavePuesto.Trim, 5, 3) = "623" Then
					TCONCEPTO.[Item]("41A").Total = TCONCEPTO.[Item]("41A").Total + 100
				End If
				If Mid(Trab.ClavePuesto.Trim, 5, 3) = "610" Or Mid(Trab.ClavePuesto.Trim, 5, 3) = "628" Then
					TCONCEPTO.[Item]("41A").Total = TCONCEPTO.[Item]("41A").Total + 150
				End If
				If Mid(Trab.ClavePuesto.Trim, 5, 3) = "612" Or Mid(Trab.ClavePuesto.Trim, 5, 3) = "613" Or Mid(Trab.ClavePuesto.Trim, 5, 3) = "616" Or Mid(Trab.ClavePuesto.Trim, 5, 3) = "601" Or Mid(Trab.ClavePuesto.Trim, 5, 3) = "607" Or Mid(Trab.ClavePuesto.Trim, 5, 3) = "608" Then
					TCONCEPTO.[Item]("41A").Total = TCONCEPTO.[Item]("41A").Total + 80
				End If
			End If
			
			' 53E mirrors the final 41A total, including any month-end extra.
			TCONCEPTO.[Item]("53E").Total = TCONCEPTO.[Item]("41A").Total
			
			' PGR1 is a running sum across concepts, so each of these functions must run once per
			' calculation or the amount is counted twice.
			TCONCEPTO.[Item]("PGR1").Total = TCONCEPTO.[Item]("PGR1").Total + TCONCEPTO.[Item]("41A").Total
			
			' The premium is fully taxable: nothing is exempt and Gravado equals Total.
			TCONCEPTO.[Item]("41A").Exento = 0
			TCONCEPTO.[Item]("41A").Gravado = TCONCEPTO.[Item]("41A").Total - TCONCEPTO.[Item]("41A").Exento
		Catch ex As Exception
			
			MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
			
		End Try
		
	End Function
	
	Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		
		Dim Trab As CLS_TRABAJADORc
		Dim TCONCEPTO As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			TCONCEPTO = mCONCEPTOS
			Trab = mTRABAJADOR
			
			' When not captured, only company "005" with branch "005" gets a value, copied from
			' 40B's Cap1. For any other worker, Total is left unchanged.
			If TCONCEPTO.[Item]("41B").Capturado Then
				TCONCEPTO.[Item]("41B").Total = TCONCEPTO.[Item]("41B").Cap1
			Else
				If Trab.ClaveCompania.Trim = "005" And Trab.ClaveSucursal.Trim = "005" Then
					TCONCEPTO.[Item]("41B").Total = TCONCEPTO.[Item]("40B").Cap1
				End If
			End If
			
			TCONCEPTO.[Item]("PGR1").Total = TCONCEPTO.[Item]("PGR1").Total + TCONCEPTO.[Item]("41B").Total
			
			TCONCEPTO.[Item]("41B").Exento = 0
			TCONCEPTO.[Item]("41B").Gravado = TCONCEPTO.[Item]("41B").Total - TCONCEPTO.[Item]("41B").Exento
			
		Catch ex As Exception
			
			MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
			
		End Try
		
	End Function
	
	Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		
		Dim Trab As CLS_TRABAJADORc
		Dim TCONCEPTO As CLS_COLLECTION_CONCEPTOS
		Dim vDI As Double
		
		Try
			
			TCONCEPTO = mCONCEPTOS
			Trab = mTRABAJADOR
			
			If TCONCEPTO.[Item]("41C").Capturado Then
				' The captured Cap1 is multiplied by the daily salary and mirrored into 40B. For
				' example, Cap1 2 with SueldoDiario 300 gives 600 in both concepts.
				TCONCEPTO.[Item]("41C").Total = TCONCEPTO.[Item]("41C").Cap1 * Trab.SueldoDiario
				TCONCEPTO.[Item]("40B").Total = TCONCEPTO.[Item]("41C").Total
				TCONCEPTO.[Item]("40B").Exento = 0
				TCONCEPTO.[Item]("40B").Gravado = TCONCEPTO.[Item]("40B").Total - TCONCEPTO.[Item]("40B").Exento
			Else
				' The automatic award equals one daily salary. It applies only to company "002",
				' factor category "S", worker types "SNA" or "SPA", and departments "304" or
				' "1022".
				If Trab.ClaveCompania.Trim = "002" And Trab.CategoriaFactor = "S" And (Trab.TipoTrabajador.Trim = "SNA" Or Trab.TipoTrabajador.Trim = "SPA") And (Trab.ClaveDepartamento.Trim = "304" Or Trab.ClaveDepartamento.Trim = "1022") Then
					TCONCEPTO.[Item]("41C").Total = Trab.SueldoDiario
					' Any difference between DAUS and DIASO, or any nonzero DIASR, cancels the
					' award. With DAUS 7, DIASO 7 and DIASR 0 the salary is kept; with DAUS 7 and
					' DIASO 6 it drops to 0.
					vDI = TCONCEPTO.[Item]("DAUS").Total - TCONCEPTO.[Item]("DIASO").Total
					If vDI <> 0 Or TCONCEPTO.[Item]("DIASR").Total <> 0 Then
						TCONCEPTO.[Item]("41C").Total = 0
					End If
					TCONCEPTO.[Item]("40B").Total = TCONCEPTO.[Item]("41C").Total
					TCONCEPTO.[Item]("40B").Exento = 0
					TCONCEPTO.[Item]("40B").Gravado = TCONCEPTO.[Item]("40B").Total - TCONCEPTO.[Item]("40B").Exento
				End If
			End If
			
			' This line runs even when neither branch set 41C, and then it adds whatever total the
			' concept already held.
			TCONCEPTO.[Item]("PGR1").Total = TCONCEPTO.[Item]("PGR1").Total + TCONCEPTO.[Item]("41C").Total
			TCONCEPTO.[Item]("41C").Exento = 0
			TCONCEPTO.[Item]("41C").Gravado = TCONCEPTO.[Item]("41C").Total - TCONCEPTO.[Item]("41C").Exento
			
		Catch ex As Exception
			
			MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
			
		End Try
		
	End Function
	
	Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		
		Dim TCONCEPTO As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			TCONCEPTO = mCONCEPTOS
			
			If TCONCEPTO.[Item]("41D").Capturado Then
				TCONCEPTO.[Item]("41D").Total = TCONCEPTO.[Item]("41D").Cap1
			End If
			
			TCONCEPTO.[Item]("PGR1").Total = TCONCEPTO.[Item]("PGR1").Total + TCONCEPTO.[Item]("41D").Total
			
			TCONCEPTO.[Item]("41D").Exento = 0
			TCONCEPTO.[Item]("41D").Gravado = TCONCEPTO.[Item]("41D").Total - TCONCEPTO.[Item]("41D").Exento
			
		Catch ex As Exception
			
			MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
			
		End Try
		
	End Function
	
	Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		
		Dim TCONCEPTO As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			TCONCEPTO = mCONCEPTOS
			
			If TCONCEPTO.[Item]("41E").Capturado Then
				TCONCEPTO.[Item]("41E").Total = TCONCEPTO.[Item]("41E").Cap1
			End If
			
			TCONCEPTO.[Item]("PGR1").Total = TCONCEPTO.[Item]("PGR1").Total + TCONCEPTO.[Item]("41E").Total
			
			TCONCEPTO.[Item]("41E").Exento = 0
			TCONCEPTO.[Item]("41E").Gravado = TCONCEPTO.[Item]("41E").Total - TCONCEPTO.[Item]("41E").Exento
			
		Catch ex As Exception
			
			MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
			
		End Try
		
	End Function
	
	
	Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
		
		'Importe máximo 13 % del salario mínimo
		
		Dim vVigente, vDiasBase, vDiasO As Double
		Dim vImporteBase As Double
		Dim vImporte As Double
		Dim vSalarioMinimo As Double
		
		Dim PER As CLS_PERIODO
		
		Dim vDiasMes As Integer
		Dim vMaxPagable As Double
		Dim PorcFAhorro As Double
		Dim vExisteDEx As Boolean
		
		Dim rowsdEx() As DataRow
		Dim Trab As CLS_TRABAJADORc
		
		Dim TCONCEPTO As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			
			PER = mPERIODO
			Trab = mTRABAJADOR
			
			TCONCEPTO = mCONCEPTOS
			
			' The minimum wage comes from the global parameters and feeds only the cap computed
			' below.
			vSalarioMinimo = gPARAMS02.SalarioMinimoZona
			
			vImporteBase = TCONCEPTO.[Item]("DVAC").Total
			' In mode "F" the DVAC days are dropped from both the cap and the day counts used
			' later.
			If MOD_CALCULO = "F" Then vImporteBase = 0
			
			' The cap is 13% of ten monthly minimum wages at 30 days, prorated by days. With a
			' minimum of 100, the month gives 3900, or 130 per day, so 15 counted days cap the
			' amount at 1950.
			vMaxPagable = vSalarioMinimo * 30 * 10 * 0.13
			vMaxPagable = vMaxPagable / 30 * (TCONCEPTO.Item("DNOM").Total + vImporteBase + TCONCEPTO.Item("SEPD").Total + TCONCEPTO.Item("DPEND").Total + TCONCEPTO.Item("DIASO").Total)
			
			vDiasMes = PER.Dias
			
			' A captured Cap1 is taken as is and is never compared with vMaxPagable. A zero Cap1
			' yields zero.
			If mCONCEPTOS.Item("42").Capturado Then
				If mCONCEPTOS.Item("42").Cap1 <> 0 Then
					mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
					vImporte = mCONCEPTOS.Item("42").Total
				Else
					vImporte = 0
					mCONCEPTOS.Item("42").Total = vImporte
				End If
				
				' In mode "F", a concept not flagged for finiquito has all its captures cleared
				' and is marked not captured, so the amount becomes zero.
				If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
					vImporte = 0
					mCONCEPTOS.Item("42").Cap1 = vImporte
					mCONCEPTOS.Item("42").Cap2 = vImporte
					mCONCEPTOS.Item("42").Cap3 = vImporte
					mCONCEPTOS.Item("42").Total = vImporte
					mCONCEPTOS.Item("42").Capturado = False
				End If
				
				TCONCEPTO.Item("42").Exento = vImporte
				TCONCEPTO.Item("42").Gravado = TCONCEPTO.Item("42").Total - TCONCEPTO.Item("42").Exento
			Else
				
				' The department and position are wrapped in commas so they match whole entries of
				' comma-delimited lists. For example, ",304," is found in ",304,1022,". Leaving
				' here skips every write below, including the EXEN accumulation.
				If InStr(gPARAMS02.NoPagaFondoDepto, "," & Trab.ClaveDepartamento.Trim & ",") Then Exit Function
				If InStr(gPARAMS02.NoPagaFondoPuesto, "," & Trab.ClavePuesto.Trim & ",") Then Exit Function
				
				vVigente = TCONCEPTO.Item("DVIG").Total + vImporteBase + TCONCEPTO.Item("SEPD").Total + TCONCEPTO.Item("DPEND").Total
				vDiasBase = vImporteBase + TCONCEPTO.Item("DIASC").Total + TCONCEPTO.Item("DPEND").Total + TCONCEPTO.Item("SEPD").Total
				vDiasO = TCONCEPTO.Item("DAUS").Total - TCONCEPTO.Item("DIASO").Total
				vVigente = TCONCEPTO.Item("DVIG").Total + vDiasBase - vDiasO
				
				If vVigente <= 0 Then vVigente = 0
				
				' Worker types starting with "S" use the FondoAhorroSp rate; every other type uses
				' FondoAhorroCp.
				If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
					PorcFAhorro = gPARAMS02.FondoAhorroSp
				Else
					PorcFAhorro = gPARAMS02.FondoAhorroCp
				End If
				
				' For example, SueldoDiario 300 × 13 days × 0.13 gives 507.
				vImporte = Trab.SueldoDiario * vVigente * PorcFAhorro
				
				TCONCEPTO.Item("42").Cap1 = vVigente
				TCONCEPTO.Item("42").Total = vImporte
				
				If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
					vImporte = 0
					mCONCEPTOS.Item("42").Cap1 = vImporte
					mCONCEPTOS.Item("42").Cap2 = vImporte
					mCONCEPTOS.Item("42").Cap3 = vImporte
					mCONCEPTOS.Item("42").Total = vImporte
					mCONCEPTOS.Item("42").Capturado = False
				End If
				
				' The cap applies only to this computed path.
				If vImporte > vMaxPagable Then vImporte = vMaxPagable
			End If
			
			' The whole fund amount is exempt. It is copied to EX42 and added to the running EXEN
			' total.
			TCONCEPTO.Item("42").Total = vImporte
			TCONCEPTO.Item("EX42").Total = vImporte
			TCONCEPTO.Item("EXEN").Total = TCONCEPTO.Item("EXEN").Total + TCONCEPTO.Item("EX42").Total
			
			TCONCEPTO.Item("42").Exento = vImporte
			TCONCEPTO.Item("42").Gravado = TCONCEPTO.Item("42").Total - TCONCEPTO.Item("42").Exento
			
			'Si es aguinaldo
			If PER.TipoNomina = 6 Then
				' For payroll type 6 only 42 and EX42 are cleared. EXEN keeps the amount already
				' added above.
				TCONCEPTO.Item("42").Total = 0
				TCONCEPTO.Item("EX42").Total = 0
				TCONCEPTO.Item("42").Exento = 0
				TCONCEPTO.Item("42").Gravado = 0
			End If
			
			If Trab.ClaveCompania.Trim = "001" Then
				
				' Single quotes are doubled so the worker key can sit inside the DataTable.Select
				' filter string.
				rowsdEx = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Trab.Clave.Trim.Replace("'", "''") & "'")
				vExisteDEx = False
				If rowsdEx.Length > 0 Then
					' The flag comes from the first matching row, and a DBNull value counts as
					' False.
					vExisteDEx = IIf(Not IsDBNull(rowsdEx(0).Item("COMP_EJECUTIVA")), rowsdEx(0).Item("COMP_EJECUTIVA"), False)
				End If
				
				' For flagged workers of company "001", the fund amount is subtracted from a
				' positive concept 13, and 13's taxable part is recomputed. The 42 total used here
				' is the one left after the payroll-type-6 clearing.
				If vExisteDEx Then
					If mCONCEPTOS.[Item]("13").Total > 0 Then
						mCONCEPTOS.[Item]("13").Total = mCONCEPTOS.[Item]("13").Total - mCONCEPTOS.[Item]("42").Total
						TCONCEPTO.[Item]("13").Exento = 0
						TCONCEPTO.[Item]("13").Gravado = TCONCEPTO.[Item]("13").Total - TCONCEPTO.[Item]("13").Exento
					End If
				End If
			End If
			
		Catch ex As Exception
			
			MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
			
		End Try
		
	End Function
	
	Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		
		Dim TCONCEPTO As CLS_CONCEPTO
		
		Try
			
			TCONCEPTO = mCONCEPTOS.Item("42A")
			
			'CAPTURADO LO PRIMARIO
			If TCONCEPTO.Capturado Then
				' The first nonzero of Cap1, Cap2 and Cap3 becomes the total, or 0 if all are
				' zero. When the concept is not captured, Total keeps its prior value.
				If TCONCEPTO.Cap1 <> 0 Then
					TCONCEPTO.Total = TCONCEPTO.Cap1
				Else
					If TCONCEPTO.Cap2 <> 0 Then
						TCONCEPTO.Total = TCONCEPTO.Cap2
					Else
						If TCONCEPTO.Cap3 <> 0 Then
							TCONCEPTO.Total = TCONCEPTO.Cap3
						Else
							TCONCEPTO.Total = 0
						End If
					End If
				End If
			End If
			
			' Both Exento and Gravado are zeroed, so this concept contributes nothing to either
			' side.
			TCONCEPTO.Exento = 0
			TCONCEPTO.Gravado = 0
			
		Catch ex As Exception
			
			MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
			
		End Try
		
	End Function
	
	Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		
		Dim TCONCEPTO As CLS_COLLECTION_CONCEPTOS
		
		Try
			TCONCEPTO = mCONCEPTOS
			
			' Only a captured Cap1 sets the total. This function writes the same "43" entry that
			' p_43_LiquidacionFondoAhorroTrabajador also sets.
			If TCONCEPTO.[Item]("43").Capturado Then
				TCONCEPTO.[Item]("43").Total = TCONCEPTO.[Item]("43").Cap1
			End If
			
			TCONCEPTO.[Item]("PGR1").Total = TCONCEPTO.[Item]("PGR1").Total + TCONCEPTO.[Item]("43").Total
			
			TCONCEPTO.[Item]("43").Exento = 0
			TCONCEPTO.[Item]("43").Gravado = TCONCEPTO.[Item]("43").Total - TCONCEPTO.[Item]("43").Exento
			
		Catch ex As Exception
			
			MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
		End Try
		
	End Function
	
	
	Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		
		Dim TANUALES As CLS_COLLECTION_CONCEPTOS
		Dim TCONCEPTO As CLS_CONCEPTO
		
		Try
			
			TANUALES = mANUALES
			TCONCEPTO = mCONCEPTOS.Item("44")
			
			' Same cascade as 42A: the first nonzero capture wins, and 0 results if none is set.
			If TCONCEPTO.Capturado Then
				If TCONCEPTO.Cap1 <> 0 Then
					TCONCEPTO.Total = TCONCEPTO.Cap1
				Else
					If TCONCEPTO.Cap2 <> 0 Then
						TCONCEPTO.Total = TCONCEPTO.Cap2
					Else
						If TCONCEPTO.Cap3 <> 0 Then
							TCONCEPTO.Total = TCONCEPTO.Cap3
						Else
							TCONCEPTO.Total = 0
						End If
					End If
				End If
			Else
				' When the concept is not captured, the total comes from the saldo of balance "54"
				' if that balance exists; otherwise Total stays as it was.
				If mSALDOS.Item("54") IsNot Nothing Then
					TCONCEPTO.Total = mSALDOS.Item("54").Saldo
				End If
			End If
			
			
			
			' Exento and Gravado are both zero, matching 42A and 44A.
			TCONCEPTO.Exento = 0
			TCONCEPTO.Gravado = 0
			
		Catch ex As Exception
			
			MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
			
		End Try
		
	End Function
	
	Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		
		Dim TANUALES As CLS_COLLECTION_CONCEPTOS
		Dim TCONCEPTO As CLS_CONCEPTO
		
		Try
			
			TANUALES = mANUALES
			TCONCEPTO = mCONCEPTOS.Item("44A")
			
			' Same capture cascade as concept 44.
			If TCONCEPTO.Capturado Then
				If TCONCEPTO.Cap1 <> 0 Then
					TCONCEPTO.Total = TCONCEPTO.Cap1
				Else
					If TCONCEPTO.Cap2 <> 0 Then
						TCONCEPTO.Total = TCONCEPTO.Cap2
					Else
						If TCONCEPTO.Cap3 <> 0 Then
							TCONCEPTO.Total = TCONCEPTO.Cap3
						Else
							TCONCEPTO.Total = 0
						End If
					End If
				End If
			Else
				' When the concept is not captured, the total comes from balance "54A" when
				' present.
				If mSALDOS.Item("54A") IsNot Nothing Then
					TCONCEPTO.Total = mSALDOS.Item("54A").Saldo
				End If
			End If
			
			TCONCEPTO.Exento = 0
			TCONCEPTO.Gravado = 0
			
		Catch ex As Exception
			
			MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
			
		End Try
		
	End Function
	
	
	
	
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'FORMULAS PARA LIQUIDACION DE FONDO DE AHORRO
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	
	Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		
		Dim TCONCEPTO As CLS_CONCEPTO
		
		Try
			
			' When the concept is not captured, the total is 54's annual accumulation minus half
			' of 71's total, since only the 71 term is divided. For example, 1000 − 200 / 2 gives
			' 900.
			TCONCEPTO = mCONCEPTOS.Item("43")
			
			'CAPTURADO LO PRIMARIO
			If TCONCEPTO.Capturado Then
				' The first nonzero capture wins, or 0 if all three are zero. This branch leaves
				' Exento and Gravado untouched.
				If TCONCEPTO.Cap1 <> 0 Then
					TCONCEPTO.Total = TCONCEPTO.Cap1
				Else
					If TCONCEPTO.Cap2 <> 0 Then
						TCONCEPTO.Total = TCONCEPTO.Cap2
					Else
						If TCONCEPTO.Cap3 <> 0 Then
							TCONCEPTO.Total = TCONCEPTO.Cap3
						Else
							TCONCEPTO.Total = 0
						End If
					End If
				End If
				
			Else
				'CALCULADO
				TCONCEPTO.Total = (mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2)
			End If
			
			
		Catch ex As Exception
			
			MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
			
		End Try
		
	End Function
	
	Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		
		Dim TCONCEPTO As CLS_CONCEPTO
		
		Try
			
			' The computed branch uses the same 54 and 71 formula as concept 43, so both concepts
			' get equal totals when neither is captured.
			TCONCEPTO = mCONCEPTOS.Item("43A")
			
			'CAPTURADO LO PRIMARIO
			If TCONCEPTO.Capturado Then
				' Same capture cascade as concept 43.
				If TCONCEPTO.Cap1 <> 0 Then
					TCONCEPTO.Total = TCONCEPTO.Cap1
				Else
					If TCONCEPTO.Cap2 <> 0 Then
						TCONCEPTO.Total = TCONCEPTO.Cap2
					Else
						If TCONCEPTO.Cap3 <> 0 Then
							TCONCEPTO.Total = TCONCEPTO.Cap3
						Else
							TCONCEPTO.Total = 0
						End If
					End If
				End If
				
			Else
				'CALCULADO
				TCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
			End If
			
			
		Catch ex As Exception
			
			MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
			
		End Try
		
	End Function
	
	Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim TCONCEPTO As CLS_COLLECTION_CONCEPTOS
		
		Try
			TCONCEPTO = mCONCEPTOS
			
			' If the concept is captured but all three captures are zero, Total keeps its prior
			' value, because this cascade has no final zero.
			If TCONCEPTO.Item("44Z").Capturado Then
				If TCONCEPTO.Item("44Z").Cap1 <> 0 Then
					TCONCEPTO.Item("44Z").Total = TCONCEPTO.Item("44Z").Cap1
				Else
					If TCONCEPTO.Item("44Z").Cap2 <> 0 Then
						TCONCEPTO.Item("44Z").Total = TCONCEPTO.Item("44Z").Cap2
					Else
						If TCONCEPTO.Item("44Z").Cap3 <> 0 Then
							TCONCEPTO.Item("44Z").Total = TCONCEPTO.Item("44Z").Cap3
						End If
					End If
				End If
				
			Else
				' When not captured, the total is the sum of 44, 44A and 28, so those three must
				' be calculated before this function runs.
				TCONCEPTO.Item("44Z").Total = TCONCEPTO.Item("44").Total + TCONCEPTO.Item("44A").Total + TCONCEPTO.Item("28").Total
			End If
			
			' The source concepts are zeroed so their amounts appear only once, under 44Z. This
			' happens even on the captured path.
			TCONCEPTO.Item("44").Total = 0
			TCONCEPTO.Item("44A").Total = 0
			TCONCEPTO.Item("28").Total = 0
			TCONCEPTO.Item("44Z").Exento = 0
			TCONCEPTO.Item("44Z").Gravado = 0
			
		Catch ex As Exception
			
			MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
		End Try
		
	End Function
	
End Class
