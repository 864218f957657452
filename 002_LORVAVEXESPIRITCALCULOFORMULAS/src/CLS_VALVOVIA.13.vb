' Computes absence-day payroll concepts for one worker and one period, storing each result in the
' Cap1 and Total of a named entry in the concept collection rather than returning it. Nine methods
' count matching rows in a global table: gdtINCAPACIDADES for DIASTR, and gdtFALTAS for the rest.
' They filter by worker key, a date window and a type letter, then cap the count at 6 when the
' worker's payroll type key is "1". The DAUS and DAUSR methods add five of those concepts
' together, so they must run after the concepts they read have been filled. Every method catches
' its own exceptions and shows them in a message box, so a failure leaves the concept as it was
' and the caller never sees the error.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports ESPIRIT = LORVAVEX.ESPIRIT.CALCULO.DESCARGA
Imports SALARIOS = LORVAVEX.ESPIRIT.CALCULO.SALARIOS
Imports FACT = LORVAVEX.ESPIRIT.CALCULO.FACTORES_COMUNES
Imports COM = LORVAVEX.ESPIRIT.COMUN
Imports KPL
Imports LORVAVEX.ESPIRIT.CONSTVB
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS

Partial Public Class CLS_VALVOVIA : Implements FORMULAS.I_FORMULARIO


#Region "BLOQUE CALCULOS DE AUSENTISMO"


	''' <summary>
	''' Counts work-risk incapacity days (type 'I', classification 'T') for DIASTR. Unlike the other
	''' counters, it chooses its window with TipoCorteIncapacidades rather than TipoCorteAusentismo.
	''' </summary>
	Public Overridable Function c_DIAST_R_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim c_DIAS_A_PAGAR As Integer
		Dim cFECHAFINPAUSENTISMO As Date
		Dim cFECHAINIAUSENTISMO As Date
		Dim laFaltas() As DataRow
		Dim lcFiltraTabla As String
		Dim TRABAJADOR As CLS_TRABAJADORc
		Try
			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			With mPERIODO
				c_DIAS_A_PAGAR = 0
				' A concept flagged Capturado keeps its entered value: Total is set from Cap1 and
				' no rows are counted, so manual input always overrides the table.
				If CONCEPTOS.Item("DIASTR").Capturado Then
					CONCEPTOS.Item("DIASTR").Total = CONCEPTOS.Item("DIASTR").Cap1
				Else
					' When PagoVigencia is anything other than "NO", nothing is written. Cap1 and
					' Total keep whatever values the concept already held.
					If gPARAMS02.PagoVigencia = "NO" Then
						' A setting of "A" uses the period's cut-off dates; any other value uses
						' the period's own start and end dates.
						If gPARAMS02.TipoCorteIncapacidades = "A" Then
							cFECHAINIAUSENTISMO = .FechaCorteInicial
							cFECHAFINPAUSENTISMO = .FechaCorteFinal
						Else
							cFECHAINIAUSENTISMO = .FechaInicial
							cFECHAFINPAUSENTISMO = .FechaFinal
						End If

						' If the worker's last movement falls inside the window, counting starts
						' from that date. For example, with a window of 01/03 to 15/03 and a last
						' movement on 05/03, only rows from 05/03 to 15/03 are counted. A movement
						' date outside the window leaves the window unchanged.
						If TRABAJADOR.FechaUltimoMov >= cFECHAINIAUSENTISMO And TRABAJADOR.FechaUltimoMov <= cFECHAFINPAUSENTISMO Then
							cFECHAINIAUSENTISMO = TRABAJADOR.FechaUltimoMov
						End If

						' Builds a DataTable.Select expression that joins the trimmed worker key
						' and the dates as dd/MM/yyyy text literals. The bounds are inclusive on
						' both ends.
						lcFiltraTabla = "(CLAVE_TRABAJADOR='" & TRABAJADOR.clave.Trim &
										"') and (FECHA>='" & Format(cFECHAINIAUSENTISMO, "dd/MM/yyyy") &
										"' and FECHA<='" & Format(cFECHAFINPAUSENTISMO, "dd/MM/yyyy") &
										"') and (tipo ='I') and (clasificacion ='T')"
						' Each matching row counts as one day, so the result is the number of
						' rows, not a sum of any column. No matches gives 0.
						laFaltas = gdtINCAPACIDADES.Select(lcFiltraTabla)
						c_DIAS_A_PAGAR = laFaltas.Length
						' Only payroll type "1" is capped. For example, 8 matching rows become 6
						' for type "1" but stay 8 for any other type.
						If TRABAJADOR.ClaveTipoNomina.Trim = "1" And c_DIAS_A_PAGAR > 6 Then
							c_DIAS_A_PAGAR = 6
						End If

						' Cap1 and Total both receive the computed count, so a later read of
						' either gives the same figure. DAUS and DAUSR rely on both being set.
						CONCEPTOS.Item("DIASTR").Cap1 = c_DIAS_A_PAGAR
						CONCEPTOS.Item("DIASTR").Total = c_DIAS_A_PAGAR
					End If
				End If
			End With
		Catch ex As Exception
			' The error is shown rather than rethrown. Processing of other concepts continues, and
			' this concept may be left partly updated.
			MessageBox.Show("c_DIAST_R_DiasIncapacidadRT : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Counts solidarity-permit days (gdtFALTAS rows of type 'O') into DIASO. The worker is matched
	''' on column cve146 and the date on fha194.
	''' </summary>
	Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim c_DIAS_A_PAGAR As Integer
		Dim cFECHAFINPAUSENTISMO As Date
		Dim cFECHAINIAUSENTISMO As Date
		Dim laFaltas() As DataRow
		Dim lcFiltraTabla As String
		Dim TRABAJADOR As CLS_TRABAJADORc
		Try
			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			With mPERIODO
				c_DIAS_A_PAGAR = 0
				' Same override rule as the other counters: a Capturado DIASO keeps Cap1 as its
				' Total.
				If CONCEPTOS.Item("DIASO").Capturado Then
					CONCEPTOS.Item("DIASO").Total = CONCEPTOS.Item("DIASO").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							cFECHAINIAUSENTISMO = .FechaCorteInicial
							cFECHAFINPAUSENTISMO = .FechaCorteFinal
						Else
							cFECHAINIAUSENTISMO = .FechaInicial
							cFECHAFINPAUSENTISMO = .FechaFinal
						End If

						If TRABAJADOR.FechaUltimoMov >= cFECHAINIAUSENTISMO And TRABAJADOR.FechaUltimoMov <= cFECHAFINPAUSENTISMO Then
							cFECHAINIAUSENTISMO = TRABAJADOR.FechaUltimoMov
						End If

						' The filter uses the gdtFALTAS column names cve146 and fha194, not the
						' CLAVE_TRABAJADOR and FECHA columns of the incapacity table.
						lcFiltraTabla = "(cve146='" & TRABAJADOR.clave.Trim &
										"') and (fha194>='" & Format(cFECHAINIAUSENTISMO, "dd/MM/yyyy") &
										"' and fha194<='" & Format(cFECHAFINPAUSENTISMO, "dd/MM/yyyy") &
										"') and (tipo ='O')"
						laFaltas = gdtFALTAS.Select(lcFiltraTabla)
						c_DIAS_A_PAGAR = laFaltas.Length
						' Same cap of 6 for payroll type "1". Any other payroll type keeps the
						' full count.
						If TRABAJADOR.ClaveTipoNomina.Trim = "1" And c_DIAS_A_PAGAR > 6 Then
							c_DIAS_A_PAGAR = 6
						End If

						CONCEPTOS.Item("DIASO").Cap1 = c_DIAS_A_PAGAR
						CONCEPTOS.Item("DIASO").Total = c_DIAS_A_PAGAR
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Writes into DIASOR using exactly the same window, filter and cap as the DIASO method. With
	''' the same inputs both produce the same count, and only the target concept differs.
	''' </summary>
	Public Overridable Function c_DIASO_R_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim c_DIAS_A_PAGAR As Integer
		Dim cFECHAFINPAUSENTISMO As Date
		Dim cFECHAINIAUSENTISMO As Date
		Dim laFaltas() As DataRow
		Dim lcFiltraTabla As String
		Dim TRABAJADOR As CLS_TRABAJADORc
		Try
			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			With mPERIODO
				c_DIAS_A_PAGAR = 0
				' DIASOR has its own Capturado flag, so it can be overridden independently of
				' DIASO.
				If CONCEPTOS.Item("DIASOR").Capturado Then
					CONCEPTOS.Item("DIASOR").Total = CONCEPTOS.Item("DIASOR").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							cFECHAINIAUSENTISMO = .FechaCorteInicial
							cFECHAFINPAUSENTISMO = .FechaCorteFinal
						Else
							cFECHAINIAUSENTISMO = .FechaInicial
							cFECHAFINPAUSENTISMO = .FechaFinal
						End If

						If TRABAJADOR.FechaUltimoMov >= cFECHAINIAUSENTISMO And TRABAJADOR.FechaUltimoMov <= cFECHAFINPAUSENTISMO Then
							cFECHAINIAUSENTISMO = TRABAJADOR.FechaUltimoMov
						End If

						' Type 'O', identical to the DIASO filter.
						lcFiltraTabla = "(cve146='" & TRABAJADOR.clave.Trim &
										"') and (fha194>='" & Format(cFECHAINIAUSENTISMO, "dd/MM/yyyy") &
										"' and fha194<='" & Format(cFECHAFINPAUSENTISMO, "dd/MM/yyyy") &
										"') and (tipo ='O')"
						laFaltas = gdtFALTAS.Select(lcFiltraTabla)
						c_DIAS_A_PAGAR = laFaltas.Length
						If TRABAJADOR.ClaveTipoNomina.Trim = "1" And c_DIAS_A_PAGAR > 6 Then
							c_DIAS_A_PAGAR = 6
						End If

						CONCEPTOS.Item("DIASOR").Cap1 = c_DIAS_A_PAGAR
						CONCEPTOS.Item("DIASOR").Total = c_DIAS_A_PAGAR
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASO_R_DiasPermisoSolidario : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Counts gdtFALTAS rows of type 'P' into DIASP, following the same window, override and cap
	''' rules as the other counters.
	''' </summary>
	Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim c_DIAS_A_PAGAR As Integer
		Dim cFECHAFINPAUSENTISMO As Date
		Dim cFECHAINIAUSENTISMO As Date
		Dim laFaltas() As DataRow
		Dim lcFiltraTabla As String
		Dim TRABAJADOR As CLS_TRABAJADORc
		Try
			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			With mPERIODO
				c_DIAS_A_PAGAR = 0
				If CONCEPTOS.Item("DIASP").Capturado Then
					CONCEPTOS.Item("DIASP").Total = CONCEPTOS.Item("DIASP").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							cFECHAINIAUSENTISMO = .FechaCorteInicial
							cFECHAFINPAUSENTISMO = .FechaCorteFinal
						Else
							cFECHAINIAUSENTISMO = .FechaInicial
							cFECHAFINPAUSENTISMO = .FechaFinal
						End If

						If TRABAJADOR.FechaUltimoMov >= cFECHAINIAUSENTISMO And TRABAJADOR.FechaUltimoMov <= cFECHAFINPAUSENTISMO Then
							cFECHAINIAUSENTISMO = TRABAJADOR.FechaUltimoMov
						End If

						' Type 'P' selects the rows counted here. Changing this letter changes
						' which absences DIASP and DAUS include.
						lcFiltraTabla = "(cve146='" & TRABAJADOR.clave.Trim &
										"') and (fha194>='" & Format(cFECHAINIAUSENTISMO, "dd/MM/yyyy") &
										"' and fha194<='" & Format(cFECHAFINPAUSENTISMO, "dd/MM/yyyy") &
										"') and (tipo ='P')"
						laFaltas = gdtFALTAS.Select(lcFiltraTabla)
						c_DIAS_A_PAGAR = laFaltas.Length
						If TRABAJADOR.ClaveTipoNomina.Trim = "1" And c_DIAS_A_PAGAR > 6 Then
							c_DIAS_A_PAGAR = 6
						End If

						CONCEPTOS.Item("DIASP").Cap1 = c_DIAS_A_PAGAR
						CONCEPTOS.Item("DIASP").Total = c_DIAS_A_PAGAR
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Writes into DIASPR with the same type 'P' filter as DIASP. Only the concept key and its
	''' Capturado flag differ.
	''' </summary>
	Public Overridable Function c_DIASP_R_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim c_DIAS_A_PAGAR As Integer
		Dim cFECHAFINPAUSENTISMO As Date
		Dim cFECHAINIAUSENTISMO As Date
		Dim laFaltas() As DataRow
		Dim lcFiltraTabla As String
		Dim TRABAJADOR As CLS_TRABAJADORc
		Try
			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			With mPERIODO
				c_DIAS_A_PAGAR = 0
				If CONCEPTOS.Item("DIASPR").Capturado Then
					CONCEPTOS.Item("DIASPR").Total = CONCEPTOS.Item("DIASPR").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							cFECHAINIAUSENTISMO = .FechaCorteInicial
							cFECHAFINPAUSENTISMO = .FechaCorteFinal
						Else
							cFECHAINIAUSENTISMO = .FechaInicial
							cFECHAFINPAUSENTISMO = .FechaFinal
						End If

						If TRABAJADOR.FechaUltimoMov >= cFECHAINIAUSENTISMO And TRABAJADOR.FechaUltimoMov <= cFECHAFINPAUSENTISMO Then
							cFECHAINIAUSENTISMO = TRABAJADOR.FechaUltimoMov
						End If

						lcFiltraTabla = "(cve146='" & TRABAJADOR.clave.Trim &
										"') and (fha194>='" & Format(cFECHAINIAUSENTISMO, "dd/MM/yyyy") &
										"' and fha194<='" & Format(cFECHAFINPAUSENTISMO, "dd/MM/yyyy") &
										"') and (tipo ='P')"
						' Same table and filter as the DIASP method, so both give the same row
						' count for a given worker and window.
						laFaltas = gdtFALTAS.Select(lcFiltraTabla)
						c_DIAS_A_PAGAR = laFaltas.Length
						If TRABAJADOR.ClaveTipoNomina.Trim = "1" And c_DIAS_A_PAGAR > 6 Then
							c_DIAS_A_PAGAR = 6
						End If

						CONCEPTOS.Item("DIASPR").Cap1 = c_DIAS_A_PAGAR
						CONCEPTOS.Item("DIASPR").Total = c_DIAS_A_PAGAR
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASP_R_DiasPermisoSinSueldo : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Counts gdtFALTAS rows of type 'R' into DIASR. Each row adds one to the count, as in the
	''' other counters.
	''' </summary>
	Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim c_DIAS_A_PAGAR As Integer
		Dim cFECHAFINPAUSENTISMO As Date
		Dim cFECHAINIAUSENTISMO As Date
		Dim laFaltas() As DataRow
		Dim lcFiltraTabla As String
		Dim TRABAJADOR As CLS_TRABAJADORc
		Try
			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			With mPERIODO
				c_DIAS_A_PAGAR = 0
				If CONCEPTOS.Item("DIASR").Capturado Then
					CONCEPTOS.Item("DIASR").Total = CONCEPTOS.Item("DIASR").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							cFECHAINIAUSENTISMO = .FechaCorteInicial
							cFECHAFINPAUSENTISMO = .FechaCorteFinal
						Else
							cFECHAINIAUSENTISMO = .FechaInicial
							cFECHAFINPAUSENTISMO = .FechaFinal
						End If

						If TRABAJADOR.FechaUltimoMov >= cFECHAINIAUSENTISMO And TRABAJADOR.FechaUltimoMov <= cFECHAFINPAUSENTISMO Then
							cFECHAINIAUSENTISMO = TRABAJADOR.FechaUltimoMov
						End If

						' Type 'R' filter. Rows of other types in gdtFALTAS are ignored here.
						lcFiltraTabla = "(cve146='" & TRABAJADOR.clave.Trim &
										"') and (fha194>='" & Format(cFECHAINIAUSENTISMO, "dd/MM/yyyy") &
										"' and fha194<='" & Format(cFECHAFINPAUSENTISMO, "dd/MM/yyyy") &
										"') and (tipo ='R')"
						laFaltas = gdtFALTAS.Select(lcFiltraTabla)
						c_DIAS_A_PAGAR = laFaltas.Length
						' A count above 6 is cut to 6 only for payroll type "1". For example, 3
						' rows stay 3 whatever the payroll type.
						If TRABAJADOR.ClaveTipoNomina.Trim = "1" And c_DIAS_A_PAGAR > 6 Then
							c_DIAS_A_PAGAR = 6
						End If

						CONCEPTOS.Item("DIASR").Cap1 = c_DIAS_A_PAGAR
						CONCEPTOS.Item("DIASR").Total = c_DIAS_A_PAGAR
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Writes into DIASRR using the same type 'R' filter as DIASR. DAUSR later reads DIASRR.
	''' </summary>
	Public Overridable Function c_DIASR_R_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim c_DIAS_A_PAGAR As Integer
		Dim cFECHAFINPAUSENTISMO As Date
		Dim cFECHAINIAUSENTISMO As Date
		Dim laFaltas() As DataRow
		Dim lcFiltraTabla As String
		Dim TRABAJADOR As CLS_TRABAJADORc
		Try
			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			With mPERIODO
				c_DIAS_A_PAGAR = 0
				If CONCEPTOS.Item("DIASRR").Capturado Then
					CONCEPTOS.Item("DIASRR").Total = CONCEPTOS.Item("DIASRR").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							cFECHAINIAUSENTISMO = .FechaCorteInicial
							cFECHAFINPAUSENTISMO = .FechaCorteFinal
						Else
							cFECHAINIAUSENTISMO = .FechaInicial
							cFECHAFINPAUSENTISMO = .FechaFinal
						End If

						If TRABAJADOR.FechaUltimoMov >= cFECHAINIAUSENTISMO And TRABAJADOR.FechaUltimoMov <= cFECHAFINPAUSENTISMO Then
							cFECHAINIAUSENTISMO = TRABAJADOR.FechaUltimoMov
						End If

						lcFiltraTabla = "(cve146='" & TRABAJADOR.clave.Trim &
										"') and (fha194>='" & Format(cFECHAINIAUSENTISMO, "dd/MM/yyyy") &
										"' and fha194<='" & Format(cFECHAFINPAUSENTISMO, "dd/MM/yyyy") &
										"') and (tipo ='R')"
						laFaltas = gdtFALTAS.Select(lcFiltraTabla)
						c_DIAS_A_PAGAR = laFaltas.Length
						If TRABAJADOR.ClaveTipoNomina.Trim = "1" And c_DIAS_A_PAGAR > 6 Then
							c_DIAS_A_PAGAR = 6
						End If

						CONCEPTOS.Item("DIASRR").Cap1 = c_DIAS_A_PAGAR
						CONCEPTOS.Item("DIASRR").Total = c_DIAS_A_PAGAR
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASR_R_DiasRetardo : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Counts gdtFALTAS rows of type 'S' into DIASS, using the same window rules as the other
	''' absence counters.
	''' </summary>
	Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim c_DIAS_A_PAGAR As Integer
		Dim cFECHAFINPAUSENTISMO As Date
		Dim cFECHAINIAUSENTISMO As Date
		Dim laFaltas() As DataRow
		Dim lcFiltraTabla As String
		Dim TRABAJADOR As CLS_TRABAJADORc
		Try
			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			With mPERIODO
				c_DIAS_A_PAGAR = 0
				If CONCEPTOS.Item("DIASS").Capturado Then
					CONCEPTOS.Item("DIASS").Total = CONCEPTOS.Item("DIASS").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							cFECHAINIAUSENTISMO = .FechaCorteInicial
							cFECHAFINPAUSENTISMO = .FechaCorteFinal
						Else
							cFECHAINIAUSENTISMO = .FechaInicial
							cFECHAFINPAUSENTISMO = .FechaFinal
						End If

						If TRABAJADOR.FechaUltimoMov >= cFECHAINIAUSENTISMO And TRABAJADOR.FechaUltimoMov <= cFECHAFINPAUSENTISMO Then
							cFECHAINIAUSENTISMO = TRABAJADOR.FechaUltimoMov
						End If

						' Type 'S' filter. The date window bounds are inclusive, so rows on the
						' first and last day both count.
						lcFiltraTabla = "(cve146='" & TRABAJADOR.clave.Trim &
										"') and (fha194>='" & Format(cFECHAINIAUSENTISMO, "dd/MM/yyyy") &
										"' and fha194<='" & Format(cFECHAFINPAUSENTISMO, "dd/MM/yyyy") &
										"') and (tipo ='S')"
						laFaltas = gdtFALTAS.Select(lcFiltraTabla)
						c_DIAS_A_PAGAR = laFaltas.Length
						If TRABAJADOR.ClaveTipoNomina.Trim = "1" And c_DIAS_A_PAGAR > 6 Then
							c_DIAS_A_PAGAR = 6
						End If

						CONCEPTOS.Item("DIASS").Cap1 = c_DIAS_A_PAGAR
						CONCEPTOS.Item("DIASS").Total = c_DIAS_A_PAGAR
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Writes into DIASSR with the same type 'S' filter as DIASS. Its own Capturado flag lets it be
	''' overridden separately.
	''' </summary>
	Public Overridable Function c_DIASS_R_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim c_DIAS_A_PAGAR As Integer
		Dim cFECHAFINPAUSENTISMO As Date
		Dim cFECHAINIAUSENTISMO As Date
		Dim laFaltas() As DataRow
		Dim lcFiltraTabla As String
		Dim TRABAJADOR As CLS_TRABAJADORc
		Try
			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			With mPERIODO
				c_DIAS_A_PAGAR = 0
				' When DIASSR is Capturado, its Cap1 becomes its Total and the table is not
				' queried.
				If CONCEPTOS.Item("DIASSR").Capturado Then
					CONCEPTOS.Item("DIASSR").Total = CONCEPTOS.Item("DIASSR").Cap1
				Else
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							cFECHAINIAUSENTISMO = .FechaCorteInicial
							cFECHAFINPAUSENTISMO = .FechaCorteFinal
						Else
							cFECHAINIAUSENTISMO = .FechaInicial
							cFECHAFINPAUSENTISMO = .FechaFinal
						End If

						If TRABAJADOR.FechaUltimoMov >= cFECHAINIAUSENTISMO And TRABAJADOR.FechaUltimoMov <= cFECHAFINPAUSENTISMO Then
							cFECHAINIAUSENTISMO = TRABAJADOR.FechaUltimoMov
						End If

						lcFiltraTabla = "(cve146='" & TRABAJADOR.clave.Trim &
										"') and (fha194>='" & Format(cFECHAINIAUSENTISMO, "dd/MM/yyyy") &
										"' and fha194<='" & Format(cFECHAFINPAUSENTISMO, "dd/MM/yyyy") &
										"') and (tipo ='S')"
						laFaltas = gdtFALTAS.Select(lcFiltraTabla)
						c_DIAS_A_PAGAR = laFaltas.Length
						If TRABAJADOR.ClaveTipoNomina.Trim = "1" And c_DIAS_A_PAGAR > 6 Then
							c_DIAS_A_PAGAR = 6
						End If

						CONCEPTOS.Item("DIASSR").Cap1 = c_DIAS_A_PAGAR
						CONCEPTOS.Item("DIASSR").Total = c_DIAS_A_PAGAR
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASS_R_DiasSuspendido : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Totals five absence concepts into DAUS. There is no Capturado check, so any value in DAUS is
	''' replaced whenever PagoVigencia is "NO". DIASTR is not part of the sum.
	''' </summary>
	Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim c_DIAS_A_PAGAR As Integer
		Dim cFECHAFINPAUSENTISMO As Date
		Dim cFECHAINIAUSENTISMO As Date
		Dim laFaltas() As DataRow
		Dim lcFiltraTabla As String
		Dim TRABAJADOR As CLS_TRABAJADORc
		Try
			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			With mPERIODO
				c_DIAS_A_PAGAR = 0
				' Under any PagoVigencia other than "NO", DAUS is left untouched, matching the
				' counters, which also skip their work in that case.
				If gPARAMS02.PagoVigencia = "NO" Then
					' The window logic matches the counters, but the sum below reads only values
					' already stored in the concepts.
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						cFECHAINIAUSENTISMO = .FechaCorteInicial
						cFECHAFINPAUSENTISMO = .FechaCorteFinal
					Else
						cFECHAINIAUSENTISMO = .FechaInicial
						cFECHAFINPAUSENTISMO = .FechaFinal
					End If

					If TRABAJADOR.FechaUltimoMov >= cFECHAINIAUSENTISMO And TRABAJADOR.FechaUltimoMov <= cFECHAFINPAUSENTISMO Then
						cFECHAINIAUSENTISMO = TRABAJADOR.FechaUltimoMov
					End If


					' Cap1 adds the Cap1 values, so for captured concepts it uses the entered
					' figures. For example, DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give 4.
					CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
					' Total is summed separately from the Totals. For counted concepts it matches
					' Cap1, but the two can differ if any source concept's Cap1 and Total
					' disagree.
					CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Totals the five concepts with the R suffix into DAUSR, following the same rules as DAUS. It
	''' must run after DIASFR, DIASOR, DIASPR, DIASRR and DIASSR are set.
	''' </summary>
	Public Overridable Function c_DAUS_R_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim c_DIAS_A_PAGAR As Integer
		Dim cFECHAFINPAUSENTISMO As Date
		Dim cFECHAINIAUSENTISMO As Date
		Dim laFaltas() As DataRow
		Dim lcFiltraTabla As String
		Dim TRABAJADOR As CLS_TRABAJADORc
		Try
			TRABAJADOR = mTRABAJADOR
			CONCEPTOS = mCONCEPTOS
			With mPERIODO
				c_DIAS_A_PAGAR = 0
				' DAUSR is only recalculated when PagoVigencia is "NO". Otherwise its previous
				' values remain.
				If gPARAMS02.PagoVigencia = "NO" Then
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						cFECHAINIAUSENTISMO = .FechaCorteInicial
						cFECHAFINPAUSENTISMO = .FechaCorteFinal
					Else
						cFECHAINIAUSENTISMO = .FechaInicial
						cFECHAFINPAUSENTISMO = .FechaFinal
					End If

					If TRABAJADOR.FechaUltimoMov >= cFECHAINIAUSENTISMO And TRABAJADOR.FechaUltimoMov <= cFECHAFINPAUSENTISMO Then
						cFECHAINIAUSENTISMO = TRABAJADOR.FechaUltimoMov
					End If


					' Sums the Cap1 values of the R-suffix concepts. A concept that was never
					' filled contributes whatever Cap1 it already held.
					CONCEPTOS.Item("DAUSR").Cap1 = CONCEPTOS.Item("DIASFR").Cap1 + CONCEPTOS.Item("DIASOR").Cap1 + CONCEPTOS.Item("DIASPR").Cap1 + CONCEPTOS.Item("DIASRR").Cap1 + CONCEPTOS.Item("DIASSR").Cap1
					' Sums the Total values of the same five R-suffix concepts, independently of
					' Cap1.
					CONCEPTOS.Item("DAUSR").Total = CONCEPTOS.Item("DIASFR").Total + CONCEPTOS.Item("DIASOR").Total + CONCEPTOS.Item("DIASPR").Total + CONCEPTOS.Item("DIASRR").Total + CONCEPTOS.Item("DIASSR").Total
				End If
			End With
		Catch ex As Exception
			' As in the other methods, the error is reported and swallowed, so DAUSR may keep
			' stale values.
			MessageBox.Show("c_DAUS_R_DiasDeAusentismos : " & ex.Message)
		End Try
	End Function

#End Region

End Class
