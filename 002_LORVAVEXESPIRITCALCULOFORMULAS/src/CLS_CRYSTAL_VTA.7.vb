' Computes payroll deduction concepts for one worker and one period. Each function writes the
' Total of one keyed entry in the concepts collection it is given, and returns no value. Most
' functions first use the manually captured values (Capturado, Cap1 to Cap3). When nothing is
' captured, some derive an automatic amount from the worker's category, company, branch and type,
' from the period flags, from yearly accumulations and from gPARAMS02. Some read totals of other
' concepts ("DNOM", "DVAC", "DPEND", "40", "41", "56"), so those concepts must already be
' calculated. Each function catches its own errors and shows them in a message box, so any Total
' already written at that point stays.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.INFORMACION
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_VTA
	Implements I_FORMULARIO
	
	''' <summary>
	''' Sets Total to the first nonzero of Cap1, Cap2, Cap3 in that order, without checking
	''' Capturado. For example, Cap1 = 0 and Cap2 = 120 gives 120. When all three are zero, Total is
	''' not reset and keeps its previous value. The worker, period, yearly, balance and overtime
	''' arguments are not read.
	''' </summary>
	Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		
		Const A_CONCEPTO As String = "56C"
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item(A_CONCEPTO).Cap1 <> 0 Then
				oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap1
			ElseIf oCONCEP.Item(A_CONCEPTO).Cap2 <> 0 Then 
				oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap2
			ElseIf oCONCEP.Item(A_CONCEPTO).Cap3 <> 0 Then 
				oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap3
			End If
			
		Catch ex As Exception
			MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Manual capture wins. Otherwise the union fee is either a flat amount from
	''' gPARAMS02.CuotaSindicalMonto or a per-company formula. When no rule matches, Total is left
	''' untouched rather than zeroed.
	''' </summary>
	Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		' - PROPORCIONA LA CUOTA SINDICAL
		
		Const A_CONCEPTO As String = "58"
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		Dim oPERIODO As CLS_PERIODO
		Dim oTRAB As CLS_TRABAJADORc
		
		Dim mANUAL As CLS_COLLECTION_CONCEPTOS

		Dim gSALARIO_MINIMO_ZONA_A As Double
		
		Try 
			
			oCONCEP = mCONCEPTOS
			
			oPERIODO = mPERIODO
			
			oTRAB = mTRABAJADOR
			
			mANUAL = mANUALES
			
			' Only the company "012" rule below uses this value.
			gSALARIO_MINIMO_ZONA_A = gPARAMS02.SalarioMinimoZona

			If oCONCEP.Item(A_CONCEPTO).Capturado Then
				oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap1
			ElseIf oTRAB.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (oTRAB.ClaveCompania.Trim <> "001" And oTRAB.ClaveCompania.Trim <> "002" And oTRAB.ClaveCompania.Trim <> "003" And oTRAB.ClaveCompania.Trim <> "004" And oTRAB.ClaveCompania.Trim <> "006" And oTRAB.ClaveCompania.Trim <> "012" And oTRAB.ClaveCompania.Trim <> "005") Or oTRAB.ClaveCompania.Trim = "005" And oTRAB.ClaveSucursal.Trim <> "005" Then
				' And binds tighter than Or, so the condition above reads as two separate cases.
				' The first is (category S, nonzero flat amount, and company outside 001-006 and
				' 012). The second is (company 005 with a branch other than 005). The second case
				' charges the flat amount whatever the category or flat amount is.
				oCONCEP.Item(A_CONCEPTO).Total = gPARAMS02.CuotaSindicalMonto
				
			ElseIf oTRAB.CategoriaFactor.Trim = "S" Then
				
				' For company 001, workers whose type does not start with "SM" pay 3% of daily
				' salary per nominal day. For example, a salary of 200 with DNOM = 15 gives 200 ×
				' 0.03 × 15 = 90.
				If oTRAB.ClaveCompania.Trim = "001" And Mid(oTRAB.TipoTrabajador.Trim, 1, 2) <> "SM" Then
					oCONCEP.Item(A_CONCEPTO).Total = (oTRAB.SueldoDiario * 0.03) * oCONCEP.Item("DNOM").Total
				End If
				' Company 002 uses the same rule at 2%.
				If oTRAB.ClaveCompania.Trim = "002" And Mid(oTRAB.TipoTrabajador.Trim, 1, 2) <> "SM" Then
					oCONCEP.Item(A_CONCEPTO).Total = (oTRAB.SueldoDiario * 0.02) * oCONCEP.Item("DNOM").Total
				End If
				' Company 003 charges 3% of the daily salary over the nominal, vacation and
				' pending days combined, with no worker type check.
				If oTRAB.ClaveCompania.Trim = "003" Then
					oCONCEP.Item(A_CONCEPTO).Total = (oTRAB.SueldoDiario * 0.03) * (oCONCEP.Item("DNOM").Total + oCONCEP.Item("DVAC").Total + oCONCEP.Item("DPEND").Total)
				End If
				' For company 004 (type other than SMA), the flat amount is charged in the period
				' that starts a month.
				If oTRAB.ClaveCompania.Trim = "004" And oTRAB.TipoTrabajador.Trim <> "SMA" And oPERIODO.IsMesInicio Then
					oCONCEP.Item(A_CONCEPTO).Total = gPARAMS02.CuotaSindicalMonto
				End If
				' At month end it is charged only if nothing has accumulated this month. If a
				' period both starts and ends a month, both rules set the same amount.
				If oTRAB.ClaveCompania.Trim = "004" And oTRAB.TipoTrabajador.Trim <> "SMA" And mANUAL.Item(A_CONCEPTO).AcumuladoMensual = 0 And oPERIODO.IsMesFin Then
					oCONCEP.Item(A_CONCEPTO).Total = gPARAMS02.CuotaSindicalMonto
				End If
				' Company 005, branch 005 reaches this branch only because of the Or case above.
				' It pays the flat amount only at month end.
				If oTRAB.ClaveCompania.Trim = "005" And oTRAB.ClaveSucursal.Trim = "005" And oPERIODO.IsMesFin Then
					oCONCEP.Item(A_CONCEPTO).Total = gPARAMS02.CuotaSindicalMonto
				End If
				If oTRAB.ClaveCompania.Trim = "006" Then
					' Company 006 charges 2% of the daily salary per nominal day.
					oCONCEP.Item(A_CONCEPTO).Total = (oTRAB.SueldoDiario * 0.02) * (oCONCEP.Item("DNOM").Total)
				End If
				If oTRAB.ClaveCompania.Trim = "012" Then
					' Company 012 pays half the minimum wage. For example, a minimum wage of 200
					' gives 100.
					oCONCEP.Item(A_CONCEPTO).Total = gSALARIO_MINIMO_ZONA_A / 2
				End If
			End If
			
		Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Applies only to companies 009 and 012 with category S. The aim is a monthly total of 69.
	''' </summary>
	Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		
		Const A_CONCEPTO As String = "58A"
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		Dim mANUAL As CLS_COLLECTION_CONCEPTOS
		Dim oPERIODO As CLS_PERIODO
		Dim oTRAB As CLS_TRABAJADORc
		
		
		Try
			
			oCONCEP = mCONCEPTOS
			mANUAL = mANUALES
			oPERIODO = mPERIODO
			oTRAB = mTRABAJADOR
			
			If oTRAB.ClaveCompania.Trim = "009" Or oTRAB.ClaveCompania.Trim = "012" Then
				If oTRAB.CategoriaFactor.Trim = "S" Then
					If oCONCEP.Item(A_CONCEPTO).Capturado Then
						oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap1
						
					ElseIf oPERIODO.IsMesFin And mANUAL.Item(A_CONCEPTO).AcumuladoMensual < 69 Then 
						' At month end this tops up what has already been charged. For example,
						' 34.5 accumulated gives 69 - 34.5 = 34.5.
						oCONCEP.Item(A_CONCEPTO).Total = 69 - mANUAL.Item(A_CONCEPTO).AcumuladoMensual
					Else 
						' In any other period the charge is half the monthly amount, 34.5. At
						' month end with 69 or more already accumulated, the condition above fails
						' and this half charge still applies.
						oCONCEP.Item(A_CONCEPTO).Total = 69 / 2
					End If
				End If
			End If
			
		Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Follows the same pattern as the 58A routine, for the same companies and category, with a
	''' monthly target of 5.
	''' </summary>
	Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		
		Const A_CONCEPTO As String = "58B"
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		Dim mANUAL As CLS_COLLECTION_CONCEPTOS
		Dim oPERIODO As CLS_PERIODO
		Dim oTRAB As CLS_TRABAJADORc
		
		Try
			
			
			oCONCEP = mCONCEPTOS
			mANUAL = mANUALES
			oPERIODO = mPERIODO
			oTRAB = mTRABAJADOR
			
			If oTRAB.ClaveCompania.Trim = "009" Or oTRAB.ClaveCompania.Trim = "012" Then
				If oTRAB.CategoriaFactor.Trim = "S" Then
					If oCONCEP.Item(A_CONCEPTO).Capturado Then
						oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap1
						
					ElseIf oPERIODO.IsMesFin And mANUAL.Item(A_CONCEPTO).AcumuladoMensual < 5 Then 
						' At month end this charges the remainder to 5. For example, 2.5
						' accumulated gives 2.5.
						oCONCEP.Item(A_CONCEPTO).Total = 5 - mANUAL.Item(A_CONCEPTO).AcumuladoMensual
					Else 
						' In any other period, and at month end once 5 has been reached, the
						' charge is 2.5.
						oCONCEP.Item(A_CONCEPTO).Total = 5 / 2
					End If
				End If
				
			End If
			
		Catch ex As Exception
			MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
		End Try
		
	End Function
	
	Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Const A_CONCEPTO As String = "59"

        Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
        Dim gSALARIO_MINIMO_ZONA_A As Double


        Dim gSALARIO_MINIMO_ZONA_C As Double
        Dim oPERIODO As CLS_PERIODO


        Dim oTRAB As CLS_TRABAJADORc

        Try
            oCONCEP = mCONCEPTOS
            oTRAB = mTRABAJADOR
            oPERIODO = mPERIODO

            gSALARIO_MINIMO_ZONA_A = gPARAMS02.SalarioMinimoDf

            ' Derived as twice the base minimum wage times 1.2. For example, 100 gives 240. It is
            ' not used afterwards in this function.
            gSALARIO_MINIMO_ZONA_C = gSALARIO_MINIMO_ZONA_A * 2 * 1.2

            ' Zeroing Total first means every path that sets nothing yields 0 instead of a
            ' previous value.
            oCONCEP.Item(A_CONCEPTO).Total = 0

            If oCONCEP.Item(A_CONCEPTO).Capturado Then
                If oCONCEP.Item(A_CONCEPTO).Cap1 <> 0 Then
                    oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap1
                ElseIf oCONCEP.Item(A_CONCEPTO).Cap2 <> 0 Then
                    ' Cap2 is a count multiplied by the gPARAMS02.Alimentos rate. For example,
                    ' Cap2 = 3 and a rate of 25 give 75.
                    oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap2 * gPARAMS02.Alimentos
                Else
                    oCONCEP.Item(A_CONCEPTO).Total = 0
                End If
            Else
                ' Without a capture, category C workers are charged the sum of concepts 40 and 41.
                ' Those totals must already be computed for this period.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item("40").Total + oCONCEP.Item("41").Total
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

	Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Const A_CONCEPTO As String = "60A"
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		Dim oTRAB As CLS_TRABAJADORc
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			oTRAB = mTRABAJADOR
			
			' Reset so that workers outside the captured and branch rules end with 0.
			oCONCEP.Item(A_CONCEPTO).Total = 0
			
			If oCONCEP.Item(A_CONCEPTO).Capturado Then
				oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap1
				
			ElseIf oTRAB.CategoriaFactor.Trim = "S" Then 
				' The life insurance amount from gPARAMS02 applies only to category S workers of
				' company 005, branch 005.
				If oTRAB.ClaveCompania.Trim = "005" And oTRAB.ClaveSucursal.Trim = "005" Then
					oCONCEP.Item(A_CONCEPTO).Total = gPARAMS02.SeguroVidaSindicato
				End If
				
			End If
			
		Catch ex As Exception
			MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Always recomputed, with no Capturado check: Cap1 is a number of days at the daily salary,
	''' plus the fixed amount in Cap2.
	''' </summary>
	Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oTRAB As CLS_TRABAJADORc
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
        
		
		Try
			
			oTRAB = mTRABAJADOR
			oCONCEP = mCONCEPTOS
			' For example, a daily salary of 200, Cap1 = 2 and Cap2 = 50 give 450. Zero captures
			' give 0.
			oCONCEP.Item("61").Total = oTRAB.SueldoDiario * oCONCEP.Item("61").Cap1 + oCONCEP.Item("61").Cap2
		
        Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1. When nothing is captured, Total keeps its earlier value because
	''' there is no reset.
	''' </summary>
	Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("63").Capturado Then
				oCONCEP.Item("63").Total = oCONCEP.Item("63").Cap1
				
			End If
			
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 into concept 65. Otherwise Total is not touched.
	''' </summary>
	Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("65").Capturado Then
				oCONCEP.Item("65").Total = oCONCEP.Item("65").Cap1
			End If
			
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
		End Try
		
	End Function

	''' <summary>
	''' A captured Cap1 takes precedence. Otherwise only category S workers of company 001 whose
	''' type is not SMA get the fixed charge of 5. Everyone else keeps the previous Total.
	''' </summary>
	Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		
		Const A_CONCEPTO As String = "65A"
		Const COSTO As Integer = 5
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		Dim oTRAB As CLS_TRABAJADORc
		
		Try
			
			oCONCEP = mCONCEPTOS
			oTRAB = mTRABAJADOR
			
			If oCONCEP.Item(A_CONCEPTO).Capturado Then
				
				oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap1
				
			ElseIf oTRAB.CategoriaFactor.Trim = "S" And oTRAB.ClaveCompania.Trim = "001" And oTRAB.TipoTrabajador.Trim <> "SMA" Then 
				oCONCEP.Item(A_CONCEPTO).Total = COSTO
			End If
			
		Catch ex As Exception
			MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
		End Try
		
	End Function

	''' <summary>
	''' Copies the captured Cap1 of concept 65B. Otherwise Total is left as is.
	''' </summary>
	Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("65B").Capturado Then
				oCONCEP.Item("65B").Total = oCONCEP.Item("65B").Cap1
			End If
			
		Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 65C. Otherwise Total is left as is.
	''' </summary>
	Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("65C").Capturado Then
				oCONCEP.Item("65C").Total = oCONCEP.Item("65C").Cap1
			End If
			
		Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 65F. Otherwise Total is left as is.
	''' </summary>
	Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("65F").Capturado Then
				oCONCEP.Item("65F").Total = oCONCEP.Item("65F").Cap1
			End If
			
		Catch ex As Exception
			MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
		End Try
	End Function
	
	''' <summary>
	''' Charges the housing insurance only when concept 56 has a nonzero total this period, so
	''' concept 56 must be computed first.
	''' </summary>
	Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		
		Const A_CONCEPTO As String = "66"
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		Dim mANUAL As CLS_COLLECTION_CONCEPTOS
		Dim oPERIODO As CLS_PERIODO
		
		Dim oTRAB As CLS_TRABAJADORc
		
		Try
			
			oTRAB = mTRABAJADOR
			oPERIODO = mPERIODO
			oCONCEP = mCONCEPTOS
			mANUAL = mANUALES
			
			If oCONCEP.Item("56").Total <> 0 Then
				'SI TRAE MOVIMIENTOs
				If oCONCEP.Item(A_CONCEPTO).Capturado Then
					'SI TRAE MOVIMIENTOS MANUALES
					If oCONCEP.Item(A_CONCEPTO).Cap1 <> 0 Then
						' Captured values use the first nonzero of Cap1, Cap2, Cap3.
						oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap1
					ElseIf oCONCEP.Item(A_CONCEPTO).Cap2 <> 0 Then 
						oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap2
					ElseIf oCONCEP.Item(A_CONCEPTO).Cap3 <> 0 Then 
						oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap3
					Else
						' All three are zero here, so this writes 0.
						oCONCEP.Item(A_CONCEPTO).Total = oCONCEP.Item(A_CONCEPTO).Cap1
					End If
				Else
					'SI TRAE MOVIMIENTOS AUTOMATICOS, EN CASO DE QUE NO EXISTAN, NO SE HACE DESCUENTO
					If mANUAL.Item(A_CONCEPTO).AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
						If oPERIODO.IsBimestreFin Then
							' The last period charges the exact remainder. For example, a policy
							' of 120 with 90 accumulated gives 30.
							oCONCEP.Item(A_CONCEPTO).Total = gPARAMS02.PolizaSeguroInfonavit - mANUAL.Item(A_CONCEPTO).AcumuladoBimestral
						Else 
							' Earlier periods charge an even share. For example, a policy of 120
							' over 4 periods gives 30.
							oCONCEP.Item(A_CONCEPTO).Total = gPARAMS02.PolizaSeguroInfonavit / oPERIODO.PeriodosBimestre
						End If
					Else
						oCONCEP.Item(A_CONCEPTO).Total = 0
					End If
				End If
			Else
				' With no concept 56 total the charge is zeroed, even if a capture exists.
				oCONCEP.Item(A_CONCEPTO).Total = 0
			End If
		Catch ex As Exception
			MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 67. Otherwise Total is left as is.
	''' </summary>
	Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("67").Capturado Then
				oCONCEP.Item("67").Total = oCONCEP.Item("67").Cap1
			End If
			
		Catch ex As Exception
			MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 68. Otherwise Total is left as is.
	''' </summary>
	Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("68").Capturado Then
				oCONCEP.Item("68").Total = oCONCEP.Item("68").Cap1
			End If
			
		Catch ex As Exception
			MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 68A. Otherwise Total is left as is.
	''' </summary>
	Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("68A").Capturado Then
				oCONCEP.Item("68A").Total = oCONCEP.Item("68A").Cap1
			End If
			
		Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 69. Otherwise Total is left as is.
	''' </summary>
	Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("69").Capturado Then
				oCONCEP.Item("69").Total = oCONCEP.Item("69").Cap1
			End If
			
		Catch ex As Exception
			MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 70. Otherwise Total is left as is.
	''' </summary>
	Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("70").Capturado Then
				oCONCEP.Item("70").Total = oCONCEP.Item("70").Cap1
			End If
			
		Catch ex As Exception
			MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 71D. Otherwise Total is left as is.
	''' </summary>
	Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("71D").Capturado Then
				oCONCEP.Item("71D").Total = oCONCEP.Item("71D").Cap1
			End If
			
		Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 72. Otherwise Total is left as is.
	''' </summary>
	Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("72").Capturado Then
				oCONCEP.Item("72").Total = oCONCEP.Item("72").Cap1
			End If
			
		Catch ex As Exception
			MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 73. Otherwise Total is left as is.
	''' </summary>
	Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("73").Capturado Then
				oCONCEP.Item("73").Total = oCONCEP.Item("73").Cap1
			End If
			
		Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 74. Otherwise Total is left as is.
	''' </summary>
	Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("74").Capturado Then
				oCONCEP.Item("74").Total = oCONCEP.Item("74").Cap1
			End If
			
		Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the captured Cap1 of concept 75. Otherwise Total is left as is. The worker and period
	''' arguments are not read.
	''' </summary>
	Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim oCONCEP As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			oCONCEP = mCONCEPTOS
			
			If oCONCEP.Item("75").Capturado Then
				oCONCEP.Item("75").Total = oCONCEP.Item("75").Cap1
			End If
			
		Catch ex As Exception
			MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
		End Try
		
	End Function
	
End Class
