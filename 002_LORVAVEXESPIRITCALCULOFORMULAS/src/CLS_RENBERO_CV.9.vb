' Computes payroll deduction amounts for one worker, with one function per concept key. Each
' function writes its result into the Total of that concept in the collection passed as
' mCONCEPTOS, and none returns a value. Inputs are captured values (Capturado, Cap1 to Cap3),
' worker fields (ClaveCompania, ClaveSucursal, CategoriaFactor, TipoTrabajador, SueldoDiario),
' period flags, amounts accumulated in mANUALES and the global gPARAMS02. Several functions read
' totals of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those totals must be filled before
' these functions run. Any exception is shown in a message box and swallowed, so that concept
' keeps whatever Total it held before the failure.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.VACACIONES

Partial Public Class CLS_RENBERO_CV
	Implements I_FORMULARIO
	
	
	''' <summary>
	''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the total, without checking Capturado. If
	''' all three are zero, Total is not touched and keeps its earlier value.
	''' </summary>
	Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
               lCONCEPTOS = mCONCEPTOS
               With lCONCEPTOS
                   If .Item("56C").Cap1 <> 0 Then
                       .Item("56C").Total = .Item("56C").Cap1
                   ElseIf .Item("56C").Cap2 <> 0 Then
                       .Item("56C").Total = .Item("56C").Cap2
                   ElseIf .Item("56C").Cap3 <> 0 Then
                       .Item("56C").Total = .Item("56C").Cap3
                   End If
               End With
           Catch ex As Exception : MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
           End Try
       End Function
       Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
           
           Try
               Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
               Dim lPERIODO As CLS_PERIODO
               Dim lTRABAJADOR As CLS_TRABAJADORc
               Dim lACUMULADOS As CLS_COLLECTION_CONCEPTOS
               Dim lMONTO_UMA_SMG As Double

               lCONCEPTOS = mCONCEPTOS
               lPERIODO = mPERIODO
               lTRABAJADOR = mTRABAJADOR
               lACUMULADOS = mANUALES
               ' IIf evaluates both parameters and picks UMA_Diario when concept 58 has AplicaUma
               ' "SI", otherwise SalarioMinimoDf. Only the company 012 branch below uses this
               ' value.
               lMONTO_UMA_SMG = IIf(lCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
               With lCONCEPTOS
                   ' A captured Cap1 overrides every rule below, including company and category.
                   If .Item("58").Capturado Then
                       .Item("58").Total = .Item("58").Cap1
                   Else
                       ' This reads as category S, a nonzero CuotaSindicalMonto, a company
                       ' outside 001-004, 006 and 012, and not branch 005 of company 005, which
                       ' is handled at month end below. And does not
                       ' short-circuit, so every Trim here runs.
                       If lTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And ((lTRABAJADOR.ClaveCompania.Trim <> "001") And (lTRABAJADOR.ClaveCompania.Trim <> "002") And (lTRABAJADOR.ClaveCompania.Trim <> "003") And (lTRABAJADOR.ClaveCompania.Trim <> "004") And (lTRABAJADOR.ClaveCompania.Trim <> "006") And (lTRABAJADOR.ClaveCompania.Trim <> "012")) And Not ((lTRABAJADOR.ClaveCompania.Trim = "005") And (lTRABAJADOR.ClaveSucursal.Trim = "005")) Then
                           ' A flat CuotaSindicalMonto is charged in every period, not only at
                           ' month start or month end.
                           .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                       Else
                           ' The company checks below are separate Ifs, not ElseIf. A company that
                           ' none of them matches keeps its previous Total. This includes S
                           ' workers outside the listed companies when CuotaSindicalMonto is zero.
                           If lTRABAJADOR.CategoriaFactor.Trim = "S" Then
                               ' Mid(...,1,2) takes the first two characters of the trimmed type,
                               ' so every type starting with SM is skipped here. Concept 77
                               ' charges those workers instead. Example: SueldoDiario 300 and DNOM
                               ' 15 give 300 × 0.03 × 15 = 135.
                               If lTRABAJADOR.ClaveCompania.Trim = "001" And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                   .Item("58").Total = lTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                               End If
                               ' Same rule at 2 percent. Example: 300 × 0.02 × 15 = 90.
                               If lTRABAJADOR.ClaveCompania.Trim = "002" And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                   .Item("58").Total = lTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                               End If
                               If lTRABAJADOR.ClaveCompania.Trim = "003" Then
                                   ' Company 003 has no SM exclusion and applies the rate to the
                                   ' sum of three day totals. Example: 300 × 0.03 × (13 + 2 + 0) =
                                   ' 135.
                                   .Item("58").Total = lTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                               End If
                               ' Company 004 excludes only the exact type SMA, unlike the SM
                               ' prefix test above. The full amount is charged in the first period
                               ' of the month.
                               If lTRABAJADOR.ClaveCompania.Trim = "004" And lTRABAJADOR.TipoTrabajador.Trim <> "SMA" And lPERIODO.IsMesInicio Then
                                   .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                               End If
                               ' The month-end charge applies only when nothing has accumulated
                               ' under 58 this month. This keeps the month from being charged
                               ' twice when the month-start period already charged it. If a period
                               ' is both month start and month end, both Ifs assign the same
                               ' amount.
                               If lTRABAJADOR.ClaveCompania.Trim = "004" And lTRABAJADOR.TipoTrabajador.Trim <> "SMA" And lACUMULADOS.Item("58").AcumuladoMensual = 0 And lPERIODO.IsMesFin Then
                                   .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                               End If
                               ' Branch 005 of company 005 is left out of the flat rule above and
                               ' is charged once, at month end.
                               If lTRABAJADOR.ClaveCompania.Trim = "005" And lTRABAJADOR.ClaveSucursal.Trim = "005" And lPERIODO.IsMesFin Then
                                   .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                               End If
                               ' Company 006 uses 2 percent with no SM exclusion.
                               If lTRABAJADOR.ClaveCompania.Trim = "006" Then
                                   .Item("58").Total = lTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                               End If
                               If lTRABAJADOR.ClaveCompania.Trim = "012" Then
                                   ' Half the daily amount chosen above. Example: a daily amount
                                   ' of 100 gives 50.
                                   .Item("58").Total = lMONTO_UMA_SMG / 2
                               End If
                           End If
                       End If
                   End If
               End With

           Catch ex As Exception : MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
           End Try
           
       End Function
       ''' <summary>
       ''' Applies only to S-category workers of companies 009 and 012. All other workers keep their
       ''' previous Total.
       ''' </summary>
       Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
           
           Try
               Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
               Dim lPERIODO As CLS_PERIODO
               Dim lTRABAJADOR As CLS_TRABAJADORc
               Dim lACUMULADOS As CLS_COLLECTION_CONCEPTOS
               
               lCONCEPTOS = mCONCEPTOS
               lACUMULADOS = mANUALES
               lPERIODO = mPERIODO
               lTRABAJADOR = mTRABAJADOR
               With lCONCEPTOS
                   If lTRABAJADOR.ClaveCompania.Trim = "009" Or lTRABAJADOR.ClaveCompania.Trim = "012" Then
                       If lTRABAJADOR.CategoriaFactor.Trim = "S" Then
                           If .Item("58A").Capturado Then
                               .Item("58A").Total = .Item("58A").Cap1
                           Else
                               ' Every non-captured period charges 34.5, and the month-end period
                               ' charges whatever brings the month up to 69. Example: 34.5
                               ' accumulated gives 34.5 more, and 0 accumulated gives the full 69.
                               ' At month end with 69 or more already accumulated, the Else branch
                               ' still charges 34.5. Both conditions are evaluated because And
                               ' does not short-circuit.
                               If lPERIODO.IsMesFin And lACUMULADOS.Item("58A").AcumuladoMensual < 69 Then
                                   .Item("58A").Total = 69 - lACUMULADOS.Item("58A").AcumuladoMensual
                               Else
                                   .Item("58A").Total = 69 / 2
                               End If
                           End If
                       End If
                   End If
               End With
               
           Catch ex As Exception : MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
           End Try
           
           
       End Function
	''' <summary>
	''' Follows the same scheme as 58A for companies 009 and 012, with a monthly amount of 5.
	''' </summary>
	Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim lPERIODO As CLS_PERIODO
			Dim lTRABAJADOR As CLS_TRABAJADORc
			Dim lACUMULADOS As CLS_COLLECTION_CONCEPTOS
			
			lCONCEPTOS = mCONCEPTOS
			lACUMULADOS = mANUALES
			lPERIODO = mPERIODO
			lTRABAJADOR = mTRABAJADOR
			With lCONCEPTOS
                   If lTRABAJADOR.ClaveCompania.Trim = "009" Or lTRABAJADOR.ClaveCompania.Trim = "012" Then
                       If lTRABAJADOR.CategoriaFactor.Trim = "S" Then
						If .Item("58B").Capturado Then
							.Item("58B").Total = .Item("58B").Cap1
						Else
							' Example: 2.5 accumulated when the month ends gives 5 − 2.5 = 2.5,
							' and a missed first period gives the full 5. Other periods charge
							' 2.5.
							If lPERIODO.IsMesFin And lACUMULADOS.Item("58B").AcumuladoMensual < 5 Then
								.Item("58B").Total = 5 - lACUMULADOS.Item("58B").AcumuladoMensual
							Else
								.Item("58B").Total = 5 / 2
							End If
						End If
					End If
				End If
			End With
			
		Catch ex As Exception : MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
		End Try
		
		
	End Function
	''' <summary>
	''' The total is reset to 0 first, so every path that assigns nothing yields 0 rather than a
	''' leftover value.
	''' </summary>
	Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim lTRABAJADOR As CLS_TRABAJADORc
			Dim lPERIODO As CLS_PERIODO
			Dim lMONTO_UMA_SMG As Double
			Dim LMONTO_COMiDA As Double
			
			lCONCEPTOS = mCONCEPTOS
			lTRABAJADOR = mTRABAJADOR
			lPERIODO = mPERIODO
			lMONTO_UMA_SMG = IIf(lCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			LMONTO_COMiDA = lMONTO_UMA_SMG * 2 * 1.2
			lCONCEPTOS.Item("59").Total = 0
			With lCONCEPTOS
				If .Item("59").Capturado Then
					If .Item("59").Cap1 <> 0 Then
						.Item("59").Total = .Item("59").Cap1
					' Cap2 is treated as a count priced at gPARAMS02.Alimentos. Example: 10 × 25 =
					' 250.
					ElseIf .Item("59").Cap2 <> 0 Then 
						.Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
					Else
						.Item("59").Total = 0
					End If
				Else
					' Uses mTRABAJADOR directly. Category C workers are charged the sum of
					' concepts 40 and 41, which must already be computed. Other categories stay at
					' 0.
					If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
						.Item("59").Total = .Item("40").Total + .Item("41").Total
					End If
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
		End Try
		
	End Function
	''' <summary>
	''' Resets the total to 0. A captured Cap1 wins. Otherwise only S-category workers of branch 005
	''' in company 005 get the parameter SeguroVidaSindicato.
	''' </summary>
	Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim lTRABAJADOR As CLS_TRABAJADORc
			
			lCONCEPTOS = mCONCEPTOS
			lTRABAJADOR = mTRABAJADOR
			lCONCEPTOS.Item("60A").Total = 0
			With lCONCEPTOS
				If .Item("60A").Capturado Then
					.Item("60A").Total = .Item("60A").Cap1
				Else
					If lTRABAJADOR.CategoriaFactor.Trim = "S" Then
                           If lTRABAJADOR.ClaveCompania.Trim = "005" And lTRABAJADOR.ClaveSucursal.Trim = "005" Then
                               .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                           End If
                       End If
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
		End Try
		
	End Function
	''' <summary>
	''' Runs whether or not the concept is captured. Cap1 counts days at SueldoDiario and Cap2 adds
	''' a fixed amount. Example: 300 × 2 + 100 = 700. Zero in both fields overwrites the total with
	''' 0.
	''' </summary>
	Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lTRABAJADOR As CLS_TRABAJADORc
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			
			lTRABAJADOR = mTRABAJADOR
			lCONCEPTOS = mCONCEPTOS
			
			lCONCEPTOS.Item("61").Total = lTRABAJADOR.SueldoDiario * lCONCEPTOS.Item("61").Cap1 + lCONCEPTOS.Item("61").Cap2
			
		Catch ex As Exception : MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
		End Try
		
	End Function
	''' <summary>
	''' Pass-through: when captured, Cap1 becomes the total. Otherwise the previous Total stays.
	''' Concepts 65, 65B, 65C, 65F, 67 to 75 and 71D follow the same pattern.
	''' </summary>
	Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("63").Capturado Then
					.Item("63").Total = .Item("63").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
		End Try
	End Function
	Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("65").Capturado Then
					.Item("65").Total = .Item("65").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
		End Try
		
	End Function
	''' <summary>
	''' Not captured: a fixed 5 applies only to S-category workers of company 001 whose trimmed type
	''' is not exactly SMA. Others keep their previous Total.
	''' </summary>
	Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim lTRABAJADOR As CLS_TRABAJADORc
			lCONCEPTOS = mCONCEPTOS
			lTRABAJADOR = mTRABAJADOR
			With lCONCEPTOS
				If .Item("65A").Capturado Then
					.Item("65A").Total = .Item("65A").Cap1
				Else
					If lTRABAJADOR.CategoriaFactor.Trim = "S" And lTRABAJADOR.ClaveCompania.Trim = "001" And lTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
						.Item("65A").Total = 5
					End If
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same pass-through rule: only a captured Cap1 sets the total.
	''' </summary>
	Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("65B").Capturado Then
					.Item("65B").Total = .Item("65B").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
		End Try
	End Function
	Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("65C").Capturado Then
					.Item("65C").Total = .Item("65C").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
		End Try
	End Function
	Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("65F").Capturado Then
					.Item("65F").Total = .Item("65F").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Everything depends on concept 56 already holding its total. A zero there forces this concept
	''' to 0 whether or not it is captured.
	''' </summary>
	Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lTRABAJADOR As CLS_TRABAJADORc
			Dim lPERIODO As CLS_PERIODO
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim lACUMULADOS As CLS_COLLECTION_CONCEPTOS
			lTRABAJADOR = mTRABAJADOR
			lPERIODO = mPERIODO
			lCONCEPTOS = mCONCEPTOS
			lACUMULADOS = mANUALES
			With lCONCEPTOS
                   If lCONCEPTOS.Item("56").Total <> 0 Then
                       If .Item("66").Capturado Then
                           ' Captured: the first nonzero of Cap1 to Cap3 is used. When all three
                           ' are zero, the last branch assigns Cap1, which is 0.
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
                           ' Not captured: PolizaSeguroInfonavit is spread over the periods of the
                           ' bimester, and the last period takes the remainder. Example: a policy
                           ' of 30 over 4 periods charges 7.5 per period, and at bimester end 30 −
                           ' 22.5 = 7.5. Once the accumulated amount reaches the policy, the
                           ' charge is 0.
                           If lACUMULADOS.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                               If lPERIODO.IsBimestreFin Then
                                   .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - lACUMULADOS.Item("66").AcumuladoBimestral
                               Else
                                   .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / lPERIODO.PeriodosBimestre
                               End If
                           Else
                               .Item("66").Total = 0
                           End If
                       End If
                   Else 'cuantdo hay omision sin sueldo se anula solita
                       .Item("66").Total = 0
                   End If
			End With
		Catch ex As Exception : MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
		End Try
		
	End Function
	''' <summary>
	''' Pass-through: a captured Cap1 becomes the total.
	''' </summary>
	Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("67").Capturado Then
					.Item("67").Total = .Item("67").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
		End Try
	End Function
	Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("68").Capturado Then
					.Item("68").Total = .Item("68").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
		End Try
	End Function
	Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("68A").Capturado Then
					.Item("68A").Total = .Item("68A").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
		End Try
		
	End Function
	Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("69").Capturado Then
					.Item("69").Total = .Item("69").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
		End Try
		
	End Function
	Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("70").Capturado Then
					.Item("70").Total = .Item("70").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
		End Try
	End Function
	Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("71D").Capturado Then
					.Item("71D").Total = .Item("71D").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
		End Try
	End Function
	Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("72").Capturado Then
					.Item("72").Total = .Item("72").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
		End Try
	End Function
	Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("73").Capturado Then
					.Item("73").Total = .Item("73").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
		End Try
		
	End Function
	Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("74").Capturado Then
					.Item("74").Total = .Item("74").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
		End Try
		
	End Function
	Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			lCONCEPTOS = mCONCEPTOS
			With lCONCEPTOS
				If .Item("75").Capturado Then
					.Item("75").Total = .Item("75").Cap1
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
		End Try
		
	End Function
	''' <summary>
	''' Not captured: applies only to types starting with SM, which are the types that concept 58
	''' skips for companies 001 and 002. Other types and companies keep their previous Total.
	''' </summary>
	Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Try 
			
			Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
			Dim lTRABAJADOR As CLS_TRABAJADORc
			lCONCEPTOS = mCONCEPTOS
			lTRABAJADOR = mTRABAJADOR
			With lCONCEPTOS
				If .Item("77").Capturado Then
					.Item("77").Total = .Item("77").Cap1
				Else
					If Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
						If lTRABAJADOR.ClaveCompania.Trim = "001" Or lTRABAJADOR.ClaveCompania.Trim = "002" Then
							' 5 percent of SueldoDiario times DNOM. Example: 300 × 0.05 × 15 =
							' 225.
							.Item("77").Total = lTRABAJADOR.SueldoDiario * 0.05 * .Item("DNOM").Total
						End If
						' Company 004 charges a fixed 284 per period, regardless of days or
						' salary.
						If lTRABAJADOR.ClaveCompania.Trim = "004" Then
							.Item("77").Total = 284
						End If
					End If
				End If
			End With
		Catch ex As Exception : MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
		End Try
		
	End Function
End Class
