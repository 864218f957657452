' Computes payroll concepts for one worker and one period, reading and writing entries of a shared
' concept collection keyed by code strings such as "DNOM", "DVIG", "SEPD" and "PIMSP". Results
' come back only as writes into that collection, so the order of calls matters. Day counts such as
' DAUS, DINCAP, DVAC, DVIG and SEPD must be set before the IMSS, INFONAVIT and aguinaldo
' provisions read them. c_SEPD_SeptimoDia also rewrites DAUS after c_DAUS_DiasAusentismos has set
' it. Several functions let a manual capture (Capturado or Cap1) replace the computed value and
' exit early. Global parameters and global data tables supply UMA, minimum wage, rates and
' records, and each function shows any exception in a message box instead of raising it.
#Region "Imports"

Imports System
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.BDDAT
Imports LORVAVEX.ESPIRIT.CATALOGOS
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Imports LORVAVEX.ESPIRIT.POLIZAS.POLIZA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL3

#End Region

Partial Public Class CLS_PELBENEX
	Implements I_FORMULARIO

#Region "Formulas Varias"

	'--------------------------------------------------------------------------------------------
	'Seguro de Calidad, Higiene  e Incentivo de Productividad  caso 02
	'--------------------------------------------------------------------------------------------
	Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oTRABAJADOR As CLS_TRABAJADORc
		Dim oPERIODO As CLS_PERIODO
		Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim topeUma As Double
		Dim porcentajeUma As Double
		Dim DiasTrabajados As Integer
		Dim Total As Double
		Dim Caso As Integer

		Try
			oTRABAJADOR = mTRABAJADOR
			oPERIODO = mPERIODO
			oCONCEPTOS = mCONCEPTOS


			' The Double totals are assigned to an Integer, so VB rounds to the nearest whole
			' number, with halves going to the even number.
			DiasTrabajados = oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total
			' Uses the daily UMA when concept 49 is flagged "SI", otherwise the minimum wage. IIf
			' evaluates both arguments before choosing.
			topeUma = IIf(oCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			' Example: a cap of 100.5 over 7 days gives 703.5.
			Total = topeUma * DiasTrabajados

			' Fix on the Decimal truncates toward zero, so 703.5 becomes 703.
			Total = CDbl(Fix(CDec(Total)))

			' Adds to the Total that concept 49 already holds, without resetting it first, so
			' whatever earlier code left there is the base of the sum.
			For Each item As CLS_CONCEPTO In mCONCEPTOS
				' The key gets a trailing comma and the list gets commas at both ends. Example:
				' with the list "12, 45", the text ",12,45," is searched for ",45,".
				Dim conc = item.Clave.Trim & ","
				' InStr returns a position, and VB's And here works bitwise with the Boolean
				' test (True is -1, False is 0). The condition is therefore nonzero only when
				' the key is in the list and the concept type is "P". Only a whole key in
				' ConceptosPrevisionSocial matches.
				If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & conc) And item.TipoConcepto.Trim = "P" Then
					oCONCEPTOS.Item("49").Total += item.Total
				End If
			Next

			' Must run after the loop: EX49 is the accumulated total of 49 plus the exempt part of
			' concept 45.
			oCONCEPTOS.Item("EX49").Total = oCONCEPTOS.Item("49").Total + oCONCEPTOS.Item("45").Exento


		Catch ex As Exception
			' On an error, 49 may be partly accumulated and EX49 is left as it was.
			MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
		End Try
	End Function


	'--------------------------------------------------------------------------------------------
	'CALCULO DIAS DE VACACIONES
	'--------------------------------------------------------------------------------------------
	Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
						ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Dim oTRABAJADOR As CLS_TRABAJADORc
		Dim oPERIODO As CLS_PERIODO
		Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim iVAC As Integer = 0
		Dim DiasVacaciones As Integer

		Try

			oTRABAJADOR = mTRABAJADOR
			oPERIODO = mPERIODO
			oCONCEPTOS = mCONCEPTOS

			'Evaluar si el trabajador posee ajuste manual

			If oCONCEPTOS.Item("DVAC").Capturado Then
				If oCONCEPTOS.Item("DVAC").Cap1 <> 0 Then
					oCONCEPTOS.Item("DVAC").Total = oCONCEPTOS.Item("DVAC").Cap1
				End If
				Exit Function
			End If
			'*******************************************************************************
			' Trabajo normal
			'*******************************************************************************
			DiasVacaciones = oTRABAJADOR.DiasVacaciones
			' Only a positive day count is written, so zero or negative leaves the DVAC Total
			' already in the collection.
			If DiasVacaciones > 0 Then oCONCEPTOS.Item("DVAC").Total = DiasVacaciones

		Catch ex As Exception
			MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
		End Try
	End Function

	'--------------------------------------------------------------------------------------------
	'CALCULO DIAS TRABAJADOS RESPERVAR PARA VACACIONES Y OTROS USOS A TOMAR ANTES DE REVISIONES    caso 06.1
	'Numero de Dias trabajados en el periodo
	'--------------------------------------------------------------------------------------------
	Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oTRABAJADOR As CLS_TRABAJADORc
		Dim oPERIODO As CLS_PERIODO
		Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim DiasDeduccion As Double = 0
		Dim Descanso As Double = 0
		Dim Formula As String
		Dim Vac() As DataRow
		Dim iVac As Integer

		Try
			oTRABAJADOR = mTRABAJADOR
			oPERIODO = mPERIODO
			oCONCEPTOS = mCONCEPTOS

			'Evaluar si el trabajador posee ajuste manual
			If oCONCEPTOS.Item("DVIG").Capturado Then
				' Unlike DVAC, a captured DVIG takes Cap1 even when it is zero.
				oCONCEPTOS.Item("DVIG").Total = oCONCEPTOS.Item("DVIG").Cap1
				Exit Function
			End If

			' Takes the captured Cap1 of DVAC, not its Total, so vacation days reduce DVIG only
			' through the captured value.
			DiasDeduccion = oCONCEPTOS.Item("DVAC").Cap1 + oCONCEPTOS.Item("DIASC").Total + oCONCEPTOS.Item("DIASX").Total + oCONCEPTOS.Item("DPXP").Total + oCONCEPTOS.Item("DIASZ").Total
			' Rest and leave days. This sum is used only in the PagoVigencia "NO" branch below.
			Descanso = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DINCAP").Total + oCONCEPTOS.Item("DIASM").Total + oCONCEPTOS.Item("DIAST").Total + oCONCEPTOS.Item("DIASO").Total + oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total + oCONCEPTOS.Item("DIASU").Total
			' Example: 7 days worked minus 1 deduction day gives 6. Sindicalized categories (first
			' letter "S") are then capped at 6.
			oCONCEPTOS.Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - DiasDeduccion

			'VACACIONES SINDICALIZADOS COMUNES
			If Mid(oPERIODO.Categoria.Trim, 1, 1) = "S" And oCONCEPTOS.Item("DVIG").Total > 6 Then oCONCEPTOS.Item("DVIG").Total = 6

			'No pago de vacaciones
			If gPARAMS02.PagoVigencia = "NO" Then
				' With PagoVigencia "NO", an "S" category with at least 6 rest days is set to
				' exactly 6. A "Q" category with at least 15 and PagoConfianza set gets 15. Every
				' other case subtracts the rest days, e.g. 6 minus 2 gives 4. The "And" operators
				' evaluate both sides.
				If Mid(oPERIODO.Categoria.Trim, 1, 1) = "S" And Descanso >= 6 Then
					oCONCEPTOS.Item("DVIG").Total = 6
				ElseIf Mid(oPERIODO.Categoria.Trim, 1, 1) = "Q" And Descanso >= 15 And gPARAMS02.PagoConfianza Then
					oCONCEPTOS.Item("DVIG").Total = 15
				Else
					oCONCEPTOS.Item("DVIG").Total -= Descanso
				End If

			End If

			iVac = 0

			Dim dInicial As Date
			Dim dFinal As Date

			' Cut-off type "A" counts vacations between the period's cut-off dates; any other
			' value uses the period's own start and end.
			If gPARAMS02.TipoCorteVacaciones = "A" Then
				dInicial = oPERIODO.FechaCorteInicial
				dFinal = oPERIODO.FechaCorteFinal
			Else
				dInicial = oPERIODO.FechaInicial
				dFinal = oPERIODO.FechaFinal
			End If

			' A last movement that falls inside the window moves its start there. Example: a
			' window from the 1st to the 15th with a movement on the 10th counts from the 10th.
			If oTRABAJADOR.FechaUltimoMov >= dInicial And oTRABAJADOR.FechaUltimoMov <= dFinal Then
				dInicial = oTRABAJADOR.FechaUltimoMov
			End If

			' The dates are written as dd/MM/yyyy inside quotes, and the worker key is trimmed and
			' placed inside single quotes in the filter.
			Formula = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim & "') and " &
						"(fecha >= '" & Format(dInicial, "dd/MM/yyyy") & "' and " &
						"fecha <='" & Format(dFinal, "dd/MM/yyyy") & "') and " &
						"(CLAVE_AUSENTISMO ='V')"
			' Counts the worker's "V" absence rows in the global vacation table for the window.
			Vac = gdtVACACIONES.Select(Formula)
			iVac = Vac.Length


			' Keeps DVIG from going below zero, e.g. 3 days minus 5 deductions stores 0.
			If oCONCEPTOS.Item("DVIG").Total < 0 Then oCONCEPTOS.Item("DVIG").Total = 0


		Catch ex As Exception
			MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim() & "): " & ex.Message)
		End Try
	End Function

	'--------------------------------------------------------------------------------------------
	'CALCULO DE SUELDO POR SEPTIMO DIA   caso 07
	'Todos los sueldos a nomina se integran por este prestacion
	'--------------------------------------------------------------------------------------------
	Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oTRABAJADOR As CLS_TRABAJADORc
		Dim oPERIODO As CLS_PERIODO
		Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim n As Integer = 0
		Dim DiasIncapacidad As Integer
		Dim DiasAusentismos As Integer

		Try
			oTRABAJADOR = mTRABAJADOR
			oPERIODO = mPERIODO
			oCONCEPTOS = mCONCEPTOS

			' Multiplier applied to most rest-day counts below, e.g. 2 days become 2.32.
			Dim factorDescanso As Double = 1.16
			Dim diasBase As Object
			oCONCEPTOS.Item("SEPD").Total = 0
			'1er Paso
			If gPARAMS02.PagoVigencia = "NO" Then
				' Divides DNOM by 6 when PagoVigencia is "NO", otherwise DVIG.
				diasBase = oCONCEPTOS.Item("DNOM").Total / 6
			Else
				diasBase = oCONCEPTOS.Item("DVIG").Total / 6
			End If

			oCONCEPTOS.Item("SEPD").Cap1 = 0
			' SEPD is cleared here and never set again in this function, so later sums that
			' include SEPD get 0 from it.
			oCONCEPTOS.Item("SEPD").Total = 0

			'exento solo lo que falta por pagar
			'en la verdad no se pagan vacaciones, dias de descanso ni feriados
			'verdad "con vigencia" no se paga septimo dia    en la verdad el PTU =SDOS tambien
			If gPARAMS02.PagoVigencia = "NO" And oCONCEPTOS.Item("DAUS").Total < 7 Then
				Dim DiasDescanso As Double

				' Each day concept with at least one day charges a negative amount on its own 02x
				' concept. The days times 1.16 go through TruncaDecimalesDos with 2 and then times
				' SueldoDiario. Cap1 keeps the raw days and Exento is 0. Example: DIASF 2 at 300 a
				' day gives 2.32 × 300, so Total and Gravado are -696.
				If oCONCEPTOS.Item("DIASF").Total >= 1 Then
					DiasDescanso = (oCONCEPTOS.Item("DIASF").Total * factorDescanso)
					DiasDescanso = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescanso, 2)
					oCONCEPTOS.Item("02A").Cap1 = oCONCEPTOS.Item("DIASF").Total
					oCONCEPTOS.Item("02A").Total = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
					oCONCEPTOS.Item("02A").Exento = 0
					oCONCEPTOS.Item("02A").Gravado = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
				End If

				' DIASJ feeds 02L the same way.
				If oCONCEPTOS.Item("DIASJ").Total >= 1 Then
					DiasDescanso = (oCONCEPTOS.Item("DIASJ").Total * factorDescanso)
					DiasDescanso = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescanso, 2)
					oCONCEPTOS.Item("02L").Cap1 = oCONCEPTOS.Item("DIASJ").Total
					oCONCEPTOS.Item("02L").Total = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
					oCONCEPTOS.Item("02L").Exento = 0
					oCONCEPTOS.Item("02L").Gravado = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
				End If

				' DIASM feeds 02C.
				If oCONCEPTOS.Item("DIASM").Total >= 1 Then
					DiasDescanso = (oCONCEPTOS.Item("DIASM").Total * factorDescanso)
					DiasDescanso = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescanso, 2)
					oCONCEPTOS.Item("02C").Cap1 = oCONCEPTOS.Item("DIASM").Total
					oCONCEPTOS.Item("02C").Total = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
					oCONCEPTOS.Item("02C").Exento = 0
					oCONCEPTOS.Item("02C").Gravado = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
				End If

				' DIAST feeds 02D.
				If oCONCEPTOS.Item("DIAST").Total >= 1 Then
					DiasDescanso = (oCONCEPTOS.Item("DIAST").Total * factorDescanso)
					DiasDescanso = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescanso, 2)
					oCONCEPTOS.Item("02D").Cap1 = oCONCEPTOS.Item("DIAST").Total
					oCONCEPTOS.Item("02D").Total = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
					oCONCEPTOS.Item("02D").Exento = 0
					oCONCEPTOS.Item("02D").Gravado = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
				End If

				' DIASO is not multiplied by the factor: 2 days at 300 gives -600 on 02E.
				If oCONCEPTOS.Item("DIASO").Total >= 1 Then
					DiasDescanso = (oCONCEPTOS.Item("DIASO").Total)
					oCONCEPTOS.Item("02E").Cap1 = oCONCEPTOS.Item("DIASO").Total
					oCONCEPTOS.Item("02E").Total = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
					oCONCEPTOS.Item("02E").Exento = 0
					oCONCEPTOS.Item("02E").Gravado = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
				End If

				' DIASP feeds 02F.
				If oCONCEPTOS.Item("DIASP").Total >= 1 Then
					DiasDescanso = (oCONCEPTOS.Item("DIASP").Total * factorDescanso)
					DiasDescanso = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescanso, 2)
					oCONCEPTOS.Item("02F").Cap1 = oCONCEPTOS.Item("DIASP").Total
					oCONCEPTOS.Item("02F").Total = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
					oCONCEPTOS.Item("02F").Exento = 0
					oCONCEPTOS.Item("02F").Gravado = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
				End If
				' DIASR feeds 02G.
				If oCONCEPTOS.Item("DIASR").Total >= 1 Then
					DiasDescanso = (oCONCEPTOS.Item("DIASR").Total * factorDescanso)
					DiasDescanso = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescanso, 2)
					oCONCEPTOS.Item("02G").Cap1 = oCONCEPTOS.Item("DIASR").Total
					oCONCEPTOS.Item("02G").Total = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
					oCONCEPTOS.Item("02G").Exento = 0
					oCONCEPTOS.Item("02G").Gravado = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
				End If
				' DIASS feeds 02H.
				If oCONCEPTOS.Item("DIASS").Total >= 1 Then
					DiasDescanso = (oCONCEPTOS.Item("DIASS").Total * factorDescanso)
					DiasDescanso = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescanso, 2)
					oCONCEPTOS.Item("02H").Cap1 = oCONCEPTOS.Item("DIASS").Total
					oCONCEPTOS.Item("02H").Total = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
					oCONCEPTOS.Item("02H").Exento = 0
					oCONCEPTOS.Item("02H").Gravado = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
				End If
				' DIASC feeds 02I and DIASX feeds 02J, using the same factor and truncation.
				If oCONCEPTOS.Item("DIASC").Total >= 1 Then
					DiasDescanso = (oCONCEPTOS.Item("DIASC").Total * factorDescanso)
					DiasDescanso = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescanso, 2)
					oCONCEPTOS.Item("02I").Cap1 = oCONCEPTOS.Item("DIASC").Total
					oCONCEPTOS.Item("02I").Total = (DiasDescanso * oTRABAJADOR.SueldoDiario)
					oCONCEPTOS.Item("02I").Exento = 0
					oCONCEPTOS.Item("02I").Gravado = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
				End If
				If oCONCEPTOS.Item("DIASX").Total >= 1 Then
					DiasDescanso = (oCONCEPTOS.Item("DIASX").Total * factorDescanso)
					DiasDescanso = CLS_TRABAJADORc.TruncaDecimalesDos(DiasDescanso, 2)
					oCONCEPTOS.Item("02J").Cap1 = oCONCEPTOS.Item("DIASX").Total
					oCONCEPTOS.Item("02J").Total = (DiasDescanso * oTRABAJADOR.SueldoDiario)
					oCONCEPTOS.Item("02J").Exento = 0
					oCONCEPTOS.Item("02J").Gravado = -(DiasDescanso * oTRABAJADOR.SueldoDiario)
				End If

				' Overwrites DAUS with the sum of the rest-day concepts, including DIASJ. Example:
				' DIASF 1 plus DINCAP 2 stores 3. The provisions that read DAUS afterward see this
				' sum, not the value from c_DAUS_DiasAusentismos.
				If gPARAMS02.PagoVigencia = "NO" And oCONCEPTOS.Item("DAUS").Total < 7 Then oCONCEPTOS.Item("DAUS").Total = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DINCAP").Total + oCONCEPTOS.Item("DIASM").Total + oCONCEPTOS.Item("DIAST").Total + oCONCEPTOS.Item("DIASO").Total + oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total + oCONCEPTOS.Item("DIASJ").Total
			End If

		Catch ex As Exception
			' oTRABAJADOR is assigned first inside the Try, so the message can show the worker's
			' key.
			MessageBox.Show("c_SEPD_SeptimoDia (" & oTRABAJADOR.Clave.Trim() & "): " & ex.Message)
		End Try
	End Function

	'--------------------------------------------------------------------------------------------
	'CALCULO DE DIAS DE AUSENTISMO  caso 09
	'--------------------------------------------------------------------------------------------
	Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
						ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim oTRABAJADOR = mTRABAJADOR
			Dim oCONCEPTOS = mCONCEPTOS

			'Evaluar si el trabajador posee ajuste manual
			If oCONCEPTOS.Item("DAUS").Cap1 <> 0 Or oCONCEPTOS.Item("DAUS").Capturado = True Then
				oCONCEPTOS.Item("DAUS").Total = oCONCEPTOS.Item("DAUS").Cap1
				Exit Function
			End If
			' Otherwise the worker's own absence count is copied in.
			oCONCEPTOS.Item("DAUS").Total = oTRABAJADOR.DiasAusentismo

		Catch ex As Exception
			MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
		End Try
	End Function

	'--------------------------------------------------------------------------------------------
	'CALCULO DE DIAS DE PERMISO ESPECIAL
	'--------------------------------------------------------------------------------------------
	Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
						ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Dim oTRABAJADOR As CLS_TRABAJADORc
		Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim oPERIODO As CLS_PERIODO
		Dim tablaAusentismos As DataTable
		Dim filaAusentismos() As DataRow
		Dim formula As String
		Dim iAusentismos As Integer

		Try
			oTRABAJADOR = mTRABAJADOR
			oCONCEPTOS = mCONCEPTOS
			oPERIODO = mPERIODO

			' Shows the period dates in a message box each time this runs, and again after the
			' count.
			MessageBox.Show("FechaInicial : " & oPERIODO.FechaInicial & "   FechaFinal : " & oPERIODO.FechaFinal)
			'Obtener los ausentismos
			tablaAusentismos = oTRABAJADOR.GetAusentismos
			' Without an absence table the count stays 0, so DPE is written as 0.
			If tablaAusentismos IsNot Nothing Then
				' Counts "PE" rows whose date lies within the period, both ends included. The
				' dates are written as # literals in month/day/year order.
				formula = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " &
						  "(fecha_ausentismo<=#" & Format(oPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " &
						  "(tipo_ausentismo IN ('PE'))"
				filaAusentismos = tablaAusentismos.Select(formula)
				iAusentismos = filaAusentismos.Length
			End If
			MessageBox.Show("FechaInicial : " & oPERIODO.FechaInicial & "   FechaFinal : " & oPERIODO.FechaFinal & "  total: " & iAusentismos)
			oCONCEPTOS.Item("DPE").Total = iAusentismos

		Catch ex As Exception
			MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
		End Try
	End Function

	'--------------------------------------------------------------------------------------------
	'CALCULO DE DIAS DESCANSO LEGAL O FERIADOS LEGALES   caso 10
	'--------------------------------------------------------------------------------------------
	Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
						ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim oCONCEPTOS = mCONCEPTOS
			' Copies the worker's rest days into DDESC with no manual-capture check.
			oCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

		Catch ex As Exception
			MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
		End Try
	End Function

	'--------------------------------------------------------------------------------------------
	'CALCULO DE DIAS DE INCAPACIDAD MEDICA   caso 11
	'--------------------------------------------------------------------------------------------
	Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
						ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim oCONCEPTOS = mCONCEPTOS
			'Evaluar si el trabajador posee ajuste manual
			If oCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or oCONCEPTOS.Item("DINCAP").Capturado Then
				oCONCEPTOS.Item("DINCAP").Total = oCONCEPTOS.Item("DINCAP").Cap1
				Exit Function
			End If
			'*******************************************************************************
			' Trabajo normal
			'*******************************************************************************
			oCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
		End Try
	End Function

	'--------------------------------------------------------------------------------------------
	'PROVISIONES DE IMSS        caso 52
	'--------------------------------------------------------------------------------------------
	Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oPERIODO As CLS_PERIODO
		Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim BaseUma As Double
		Dim Base25Uma As Double
		Dim Base3SalariosMinimos As Double
		Dim PorcentajeCuotaFija As Double
		Dim PorcentajeCuotaExcedente As Double
		Dim PorcentajeDineroEspecie As Double
		Dim PorcentajeRiesgoTrabajo As Double
		Dim PorcentajeInvalidez As Double
		Dim PorcentajeGuarderias As Double
		Dim PorcentajeRetiro As Double
		Dim PorcentajeAhorroRetiro As Double
		Dim CuotaFija As Double
		Dim CuotaExcedente As Double
		Dim DineroEspecie As Double
		Dim RiesgoTrabajo As Double
		Dim Invalidez As Double
		Dim Guarderias As Double
		Dim Retiro As Double
		Dim DiasTrabajados As Double
		Dim DiasAusentismos As Integer
		Dim iDiasIncapacidad As Integer
		Dim PorcentajeCesantiaVejez As Double
		Dim CesantiaVejez As Double
		Dim PorcentajeCesantiaVejezPatronal As Double
		Dim CesantiaVejezPatronal As Double
		Dim PorcentajeVejezInfonavit As Double

		Try
			oPERIODO = mPERIODO
			oCONCEPTOS = mCONCEPTOS
			' Picks the daily UMA or the minimum wage by the PIMSP flag. Example: a base of 100
			' gives 2500 for 25 times and 300 for 3 times.
			BaseUma = IIf(oCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			Base25Uma = BaseUma * 25
			Base3SalariosMinimos = BaseUma * 3


			'Obtener todos los porcentajes de cuotas del IMSS segun la fecha del mes en curso.
			Dim fPorcentajeIMSS() As DataRow
			' Rates come from the newest row dated no later than the period start. If there is
			' no such row, every percentage stays 0.
			fPorcentajeIMSS = dbPORCIMSS.Select("FECHA<=#" & oPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
			' A null in retiro, cvp or APINF becomes 0. A null in the other columns makes CDbl
			' throw, which goes to the Catch and leaves PROIV, PROCV and PIMSP unchanged.
			If fPorcentajeIMSS.Length > 0 Then
				Dim row As DataRow = fPorcentajeIMSS(0)
				PorcentajeCuotaFija = CDbl(row("cfp"))
				PorcentajeCuotaExcedente = CDbl(row("cpp"))
				PorcentajeDineroEspecie = CDbl(row("pdp"))
				PorcentajeInvalidez = CDbl(row("crpp"))
				PorcentajeRetiro = CDbl(row("ivp"))
				PorcentajeGuarderias = CDbl(row("guard"))
				PorcentajeVejezInfonavit = CDbl(row("ivst"))
				PorcentajeAhorroRetiro = CDbl(IIf(Not IsDBNull(row("retiro")), row("retiro"), 0))
				PorcentajeCesantiaVejez = CDbl(IIf(Not IsDBNull(row("cvp")), row("cvp"), 0))
				PorcentajeCesantiaVejezPatronal = CDbl(IIf(Not IsDBNull(row("APINF")), row("APINF"), 0))
			End If


			' The DAUS Total read here is the one c_SEPD_SeptimoDia may have rewritten.
			DiasAusentismos = oCONCEPTOS.Item("DAUS").Total
			iDiasIncapacidad = oCONCEPTOS.Item("DINCAP").Total + oCONCEPTOS.Item("DIASM").Total + oCONCEPTOS.Item("DIAST").Total
			' Depends on SEPD, DVAC and DPEND already being set, so this must run after the
			' day-count functions.
			DiasTrabajados = oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DPEND").Total + oCONCEPTOS.Item("DIASC").Total + oCONCEPTOS.Item("DIASZ").Total

			Dim fRegPatronales() As DataRow
			' Takes the work-risk rate from the worker's first employer-registration row, or 0
			' when there is none.
			fRegPatronales = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
			If fRegPatronales.Length > 0 Then
				Dim row As DataRow = fRegPatronales(0)
				PorcentajeRiesgoTrabajo = CDbl(row("RIESGO_TRABAJO"))
			Else
				PorcentajeRiesgoTrabajo = 0
			End If

			'Realizar el calculo para las provisiones
			CuotaFija = BaseUma * (DiasTrabajados - iDiasIncapacidad) * (PorcentajeCuotaFija / 100)
			' Only the part of the integrated wage above three times the base counts. Example: 500
			' against 300 leaves 200 × 6 days × rate.
			If mTRABAJADOR.SueldoIntegrado > Base3SalariosMinimos Then
				CuotaExcedente = (mTRABAJADOR.SueldoIntegrado - Base3SalariosMinimos) * (DiasTrabajados - iDiasIncapacidad) * (PorcentajeCuotaExcedente / 100)
			Else
				CuotaExcedente = 0
			End If

			' These amounts subtract only incapacity days. The ones below also subtract absence
			' days.
			DineroEspecie = mTRABAJADOR.SueldoIntegrado * (DiasTrabajados - iDiasIncapacidad) * (PorcentajeDineroEspecie / 100)
			RiesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (DiasTrabajados - iDiasIncapacidad) * (PorcentajeInvalidez / 100)
			Invalidez = mTRABAJADOR.SueldoIntegrado * (DiasTrabajados - (DiasAusentismos + iDiasIncapacidad)) * (PorcentajeRiesgoTrabajo / 100)
			' At or above 25 times the base, the base times the ivst rate takes the place of the
			' integrated wage.
			If mTRABAJADOR.SueldoIntegrado >= Base25Uma Then
				Retiro = BaseUma * PorcentajeVejezInfonavit * (DiasTrabajados - (DiasAusentismos + iDiasIncapacidad)) * (PorcentajeRetiro / 100)
			Else
				Retiro = mTRABAJADOR.SueldoIntegrado * (DiasTrabajados - (DiasAusentismos + iDiasIncapacidad)) * (PorcentajeRetiro / 100)
			End If

			Guarderias = mTRABAJADOR.SueldoIntegrado * (DiasTrabajados - (DiasAusentismos + iDiasIncapacidad)) * (PorcentajeGuarderias / 100)

			If mTRABAJADOR.SueldoIntegrado >= Base25Uma Then
				CesantiaVejez = BaseUma * PorcentajeVejezInfonavit * (DiasTrabajados - (DiasAusentismos + iDiasIncapacidad)) * (PorcentajeCesantiaVejez / 100)
				' This amount multiplies by all the days, without subtracting absences or
				' incapacity.
				CesantiaVejezPatronal = BaseUma * PorcentajeVejezInfonavit * DiasTrabajados * (PorcentajeCesantiaVejezPatronal / 100)
			Else
				CesantiaVejez = mTRABAJADOR.SueldoIntegrado * (DiasTrabajados - (DiasAusentismos + iDiasIncapacidad)) * (PorcentajeCesantiaVejez / 100)
				CesantiaVejezPatronal = mTRABAJADOR.SueldoIntegrado * DiasTrabajados * (PorcentajeCesantiaVejezPatronal / 100)
			End If

			oCONCEPTOS.Item("PROIV").Total = Retiro
			oCONCEPTOS.Item("PROCV").Total = CesantiaVejez
			' The provision adds eight amounts. Retiro and CesantiaVejez are also stored alone in
			' PROIV and PROCV.
			oCONCEPTOS.Item("PIMSP").Total = CuotaFija + CuotaExcedente + DineroEspecie + RiesgoTrabajo + Invalidez + Retiro + Guarderias + CesantiaVejez


		Catch ex As Exception
			MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
		End Try

	End Function

	'--------------------------------------------------------------------------------------------
	'PROVISIONES DE INFONAVIT   caso 53
	'--------------------------------------------------------------------------------------------
	Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim oTRABAJADOR = mTRABAJADOR
			Dim oCONCEPTOS = mCONCEPTOS

			Dim DiasAusentismos As Integer = oCONCEPTOS.Item("DAUS").Total
			Dim DiasTrabajados = oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DPEND").Total + oCONCEPTOS.Item("DIASC").Total + oCONCEPTOS.Item("DIASZ").Total
			' Example: an integrated wage of 500, 7 days and 1 absence give 500 × 6 × 0.05 = 150.
			' If absences exceed the day sum, the result is negative.
			oCONCEPTOS.Item("PINFP").Total = oTRABAJADOR.SueldoIntegrado * (DiasTrabajados - DiasAusentismos) * 0.05

		Catch ex As Exception
			MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
		End Try
	End Function

	'--------------------------------------------------------------------------------------------
	'PROVISION DE AGUINALDO        caso 54
	'--------------------------------------------------------------------------------------------
	Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim oRegistros() As DataRow
		Dim mAntiguedadActual As Integer
		Dim DiasAguinaldo As Integer
		Dim pagoAguinaldo As Double

		Try
			oCONCEPTOS = mCONCEPTOS
			' Completed years of service plus one, so the first year is 1.
			mAntiguedadActual = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
			' Looks up the integration factor by worker type and years of service. Antiguedad is
			' compared against a quoted value.
			oRegistros = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedadActual & "'")
			If oRegistros.Length > 0 Then
				DiasAguinaldo = oRegistros(0)("dias_aguinaldo")
				' Example: 15 aguinaldo days, DNOM 6, DPEND 0, SEPD 1 and 300 a day give 15 / 365
				' × 7 × 300 ≈ 86.30.
				pagoAguinaldo = DiasAguinaldo / 365 * (oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total + oCONCEPTOS.Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
			End If
			' With no matching factor row, the amount stays 0 and 0 is written.
			oCONCEPTOS.Item("PROAG").Total = pagoAguinaldo

		Catch ex As Exception
			MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
		End Try
	End Function


	'--------------------------------------------------------------------------------------------
	'Calculo del Aguinaldo		caso 55
	'--------------------------------------------------------------------------------------------
	Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim oRegistros() As DataRow
		Dim mAntiguedadActual As Integer
		Dim DiasAguinaldo As Integer
		Dim AguinaldoTrabajador As Double

		Try
			oCONCEPTOS = mCONCEPTOS
			' Uses the same service-year rule and factor lookup as c_PROAG_PROVISION_AGUINALDO_,
			' but writes the result to AGUI.
			mAntiguedadActual = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
			oRegistros = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedadActual & "'")
			If oRegistros.Length > 0 Then
				DiasAguinaldo = oRegistros(0)("dias_aguinaldo")
				' Example: 20 days, DNOM 12, DPEND 1, SEPD 0 and 250 a day give 20 / 365 × 13 ×
				' 250 ≈ 178.08.
				AguinaldoTrabajador = DiasAguinaldo / 365 * (oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total + oCONCEPTOS.Item("SEPD").Total) * mTRABAJADOR.SueldoDiario

			End If
			' With no factor row, AGUI is set to 0.
			oCONCEPTOS.Item("AGUI").Total = AguinaldoTrabajador

		Catch ex As Exception
			MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
		End Try
	End Function
#End Region

End Class
