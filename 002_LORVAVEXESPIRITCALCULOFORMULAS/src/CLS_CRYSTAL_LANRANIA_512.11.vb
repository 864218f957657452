' Computes one worker's day counts for a period and stores them in payroll concepts keyed by codes
' such as DPXP, DINCAP and DIASO. Most methods follow the same path. If the concept was captured
' by hand, Total is copied from Cap1 and nothing is counted. Otherwise a date window is taken from
' the period's cut dates or its own dates, depending on a gPARAMS02 setting. The window's start
' moves up to the worker's last movement date when that date falls inside it. Rows in a shared
' MOD_TABLAS DataTable are then counted with Select, and the count is written back.
' c_DAUS_DiasDeAusentismos only sums other concepts, so it must run after the methods that fill
' them. Errors are shown in a message box and not rethrown.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT.CLS_TS_MATRICES_MGR_XR
Imports LORVAVEX.ESPIRIT.CLS_TS_MATRICES_XDR
Imports LORVAVEX.ESPIRIT.CLS_CONSTANTES_ESPIRIT_XDR
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_CONCEPTOS
Imports TSEspirit = Espirit
Imports System.Data.SqlClient
Imports System.Data

Partial Public Class CLS_CRYSTAL_LANRANIA_512
	Implements I_FORMULARIO


	''' <summary>
	''' Counts PP-type rows in gdtAUSENTISMOSc, one day per row, so two rows on the same date count
	''' as two. Unlike most methods here, it is not gated by PagoVigencia and applies no cap. The
	''' function never assigns a return value, so callers get Nothing and must read the result from
	''' the concept.
	''' </summary>
	Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0

			' A hand-captured value wins: Total mirrors Cap1 and the table is never queried, so a
			' captured concept keeps its figure on every recalculation.
			If xCONCEPTOS("DPXP").Capturado = True Then
				xCONCEPTOS("DPXP").Total = xCONCEPTOS("DPXP").Cap1
				Exit Function
			End If

			Dim xSQL As String
			Dim xROWs() As DataRow
			Dim xFechaInicial As Date
			Dim xFechaFinal As Date

			' Only "A" selects the cut dates; any other value, including an empty one, falls back
			' to the period's own start and end.
			If gPARAMS02.TipoCorteAusentismo = "A" Then
				xFechaInicial = xPERIODO.FechaCorteInicial
				xFechaFinal = xPERIODO.FechaCorteFinal
			Else
				xFechaInicial = xPERIODO.FechaInicial
				xFechaFinal = xPERIODO.FechaFinal
			End If

			' A worker whose last movement falls inside the window is counted only from that date.
			' Example: window 01/03–15/03 and FechaUltimoMov 10/03 gives rows dated 10/03 through
			' 15/03. A movement date outside the window leaves the start unchanged. The end date
			' is never adjusted.
			If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
				xFechaInicial = xTRABAJADOR.FechaUltimoMov
			End If


			' Builds a DataTable.Select filter. The key is trimmed before it is embedded, and both
			' date bounds are inclusive.
			xSQL = "(cve146='" & xTRABAJADOR.Clave.Trim & "')"
			xSQL = xSQL & " and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "'"
			xSQL = xSQL & " and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "')"
			xSQL = xSQL & " and (tipo ='PP')"
			xROWs = MOD_TABLAS.gdtAUSENTISMOSc.Select(xSQL)

			' Both Cap1 and Total get the count, so later sums that read either field see the same
			' number.
			xTOTAL = xROWs.Length
			xCONCEPTOS("DPXP").Cap1 = xTOTAL
			xCONCEPTOS("DPXP").Total = xTOTAL
			Exit Function

		Catch ex As Exception
			' The exception is swallowed after the message. The concept keeps whatever Cap1 and
			' Total it had before the failure, and the calculation continues.
			MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Counts type-I rows with classification E in gdtINCAPACIDADES, then applies caps that depend
	''' on the period category and the worker's factor.
	''' </summary>
	Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0

			If xCONCEPTOS("DINCAP").Capturado = True Then
				xCONCEPTOS("DINCAP").Total = xCONCEPTOS("DINCAP").Cap1
				Exit Function
			End If

			' For any PagoVigencia other than "NO", nothing is written, so Cap1 and Total keep
			' their earlier values.
			If gPARAMS02.PagoVigencia = "NO" Then
				Dim xSQL As String
				Dim xROWs() As DataRow
				Dim xFechaInicial As Date
				Dim xFechaFinal As Date

				' Incapacity windows follow TipoCorteIncapacidades, not the absence setting used
				' by the gdtFALTAS and gdtAUSENTISMOSc methods.
				If gPARAMS02.TipoCorteIncapacidades = "A" Then
					xFechaInicial = xPERIODO.FechaCorteInicial
					xFechaFinal = xPERIODO.FechaCorteFinal
				Else
					xFechaInicial = xPERIODO.FechaInicial
					xFechaFinal = xPERIODO.FechaFinal
				End If

				If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
					xFechaInicial = xTRABAJADOR.FechaUltimoMov
				End If


				' gdtINCAPACIDADES uses the columns CLAVE_TRABAJADOR and FECHA, where the absence
				' tables use cve146 and fha194.
				xSQL = "(CLAVE_TRABAJADOR='" & xTRABAJADOR.Clave.Trim & "')"
				xSQL = xSQL & " and (FECHA>='" & Format(xFechaInicial, "dd/MM/yyyy") & "'"
				xSQL = xSQL & " and FECHA<='" & Format(xFechaFinal, "dd/MM/yyyy") & "')"
				xSQL = xSQL & " and (tipo ='I')"
				xSQL = xSQL & " and (clasificacion = 'E')"
				xROWs = MOD_TABLAS.gdtINCAPACIDADES.Select(xSQL)

				xTOTAL = xROWs.Length

				' A period category starting with "S" caps the count at 6: 9 matching rows become
				' 6, while 4 stay 4.
				If Mid(xPERIODO.Categoria, 1, 1) = "S" And xTOTAL > 6 Then
					xTOTAL = 6
				End If

				' The second cap needs all four conditions at once. Example: a "Q" category,
				' CategoriaFactor "C", PagoConfianza true and 18 rows give 15. If PagoConfianza is
				' false, 18 stays 18. Both sides of And are always evaluated.
				If Mid(xPERIODO.Categoria, 1, 1) = "Q" And xTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And xTOTAL > 15 Then
					xTOTAL = 15
				End If

				' Cap1 is overwritten with the computed value, which is the same field a captured
				' entry would use.
				xCONCEPTOS("DINCAP").Cap1 = xTOTAL
				xCONCEPTOS("DINCAP").Total = xTOTAL

			End If
			Exit Function

		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same steps and caps as the E-classification count, but it selects incapacity rows classified
	''' M.
	''' </summary>
	Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0

			If xCONCEPTOS("DIASM").Capturado = True Then
				xCONCEPTOS("DIASM").Total = xCONCEPTOS("DIASM").Cap1
				Exit Function
			End If

			If gPARAMS02.PagoVigencia = "NO" Then
				Dim xSQL As String
				Dim xROWs() As DataRow
				Dim xFechaInicial As Date
				Dim xFechaFinal As Date

				If gPARAMS02.TipoCorteIncapacidades = "A" Then
					xFechaInicial = xPERIODO.FechaCorteInicial
					xFechaFinal = xPERIODO.FechaCorteFinal
				Else
					xFechaInicial = xPERIODO.FechaInicial
					xFechaFinal = xPERIODO.FechaFinal
				End If

				If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
					xFechaInicial = xTRABAJADOR.FechaUltimoMov
				End If


				xSQL = "(CLAVE_TRABAJADOR='" & xTRABAJADOR.Clave.Trim & "')"
				xSQL = xSQL & " and (FECHA>='" & Format(xFechaInicial, "dd/MM/yyyy") & "'"
				xSQL = xSQL & " and FECHA<='" & Format(xFechaFinal, "dd/MM/yyyy") & "')"
				xSQL = xSQL & " and (tipo ='I')"
				' This classification filter is the only line that differs from the other
				' incapacity counts.
				xSQL = xSQL & " and (clasificacion = 'M')"
				xROWs = MOD_TABLAS.gdtINCAPACIDADES.Select(xSQL)

				xTOTAL = xROWs.Length

				If Mid(xPERIODO.Categoria, 1, 1) = "S" And xTOTAL > 6 Then
					xTOTAL = 6
				End If

				If Mid(xPERIODO.Categoria, 1, 1) = "Q" And xTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And xTOTAL > 15 Then
					xTOTAL = 15
				End If

				xCONCEPTOS("DIASM").Cap1 = xTOTAL
				xCONCEPTOS("DIASM").Total = xTOTAL

			End If
			Exit Function

		Catch ex As Exception
			MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same steps and caps again, this time for incapacity rows classified T.
	''' </summary>
	Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0

			If xCONCEPTOS("DIAST").Capturado = True Then
				xCONCEPTOS("DIAST").Total = xCONCEPTOS("DIAST").Cap1
				Exit Function
			End If

			If gPARAMS02.PagoVigencia = "NO" Then
				Dim xSQL As String
				Dim xROWs() As DataRow
				Dim xFechaInicial As Date
				Dim xFechaFinal As Date

				If gPARAMS02.TipoCorteIncapacidades = "A" Then
					xFechaInicial = xPERIODO.FechaCorteInicial
					xFechaFinal = xPERIODO.FechaCorteFinal
				Else
					xFechaInicial = xPERIODO.FechaInicial
					xFechaFinal = xPERIODO.FechaFinal
				End If

				If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
					xFechaInicial = xTRABAJADOR.FechaUltimoMov
				End If


				xSQL = "(CLAVE_TRABAJADOR='" & xTRABAJADOR.Clave.Trim & "')"
				xSQL = xSQL & " and (FECHA>='" & Format(xFechaInicial, "dd/MM/yyyy") & "'"
				xSQL = xSQL & " and FECHA<='" & Format(xFechaFinal, "dd/MM/yyyy") & "')"
				xSQL = xSQL & " and (tipo ='I')"
				' Changing this letter is enough to retarget the count. The windows and caps above
				' stay shared in behaviour, though each method keeps its own copy.
				xSQL = xSQL & " and (clasificacion = 'T')"
				xROWs = MOD_TABLAS.gdtINCAPACIDADES.Select(xSQL)

				xTOTAL = xROWs.Length

				If Mid(xPERIODO.Categoria, 1, 1) = "S" And xTOTAL > 6 Then
					xTOTAL = 6
				End If

				If Mid(xPERIODO.Categoria, 1, 1) = "Q" And xTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And xTOTAL > 15 Then
					xTOTAL = 15
				End If

				xCONCEPTOS("DIAST").Cap1 = xTOTAL
				xCONCEPTOS("DIAST").Total = xTOTAL

			End If
			Exit Function

		Catch ex As Exception
			MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Counts O-type rows in gdtFALTAS. The cap here depends on the worker's payroll type, not on
	''' the period category.
	''' </summary>
	Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0

			If xCONCEPTOS("DIASO").Capturado = True Then
				xCONCEPTOS("DIASO").Total = xCONCEPTOS("DIASO").Cap1
				Exit Function
			End If

			If gPARAMS02.PagoVigencia = "NO" Then
				Dim xSQL As String
				Dim xROWs() As DataRow
				Dim xFechaInicial As Date
				Dim xFechaFinal As Date

				If gPARAMS02.TipoCorteAusentismo = "A" Then
					xFechaInicial = xPERIODO.FechaCorteInicial
					xFechaFinal = xPERIODO.FechaCorteFinal
				Else
					xFechaInicial = xPERIODO.FechaInicial
					xFechaFinal = xPERIODO.FechaFinal
				End If

				If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
					xFechaInicial = xTRABAJADOR.FechaUltimoMov
				End If


				xSQL = "(cve146='" & xTRABAJADOR.Clave.Trim & "')"
				xSQL = xSQL & " and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "'"
				xSQL = xSQL & " and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "')"
				xSQL = xSQL & " and (tipo ='O')"
				xROWs = MOD_TABLAS.gdtFALTAS.Select(xSQL)

				xTOTAL = xROWs.Length

				' The payroll type is trimmed before comparing, so " 1" also matches. Example: 8
				' rows with type "1" give 6; with type "2", 8 stays 8.
				If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then
					xTOTAL = 6
				End If

				xCONCEPTOS("DIASO").Cap1 = xTOTAL
				xCONCEPTOS("DIASO").Total = xTOTAL

			End If
			Exit Function

		Catch ex As Exception
			MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Counts P-type rows in gdtFALTAS and applies the same payroll-type cap of 6.
	''' </summary>
	Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0

			If xCONCEPTOS("DIASP").Capturado = True Then
				xCONCEPTOS("DIASP").Total = xCONCEPTOS("DIASP").Cap1
				Exit Function
			End If

			If gPARAMS02.PagoVigencia = "NO" Then
				Dim xSQL As String
				Dim xROWs() As DataRow
				Dim xFechaInicial As Date
				Dim xFechaFinal As Date

				If gPARAMS02.TipoCorteAusentismo = "A" Then
					xFechaInicial = xPERIODO.FechaCorteInicial
					xFechaFinal = xPERIODO.FechaCorteFinal
				Else
					xFechaInicial = xPERIODO.FechaInicial
					xFechaFinal = xPERIODO.FechaFinal
				End If

				If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
					xFechaInicial = xTRABAJADOR.FechaUltimoMov
				End If


				xSQL = "(cve146='" & xTRABAJADOR.Clave.Trim & "')"
				xSQL = xSQL & " and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "'"
				xSQL = xSQL & " and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "')"
				xSQL = xSQL & " and (tipo ='P')"
				xROWs = MOD_TABLAS.gdtFALTAS.Select(xSQL)

				xTOTAL = xROWs.Length

				' The cap is applied before storing, so Cap1 also holds the capped value that
				' c_DAUS_DiasDeAusentismos will sum.
				If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then
					xTOTAL = 6
				End If

				xCONCEPTOS("DIASP").Cap1 = xTOTAL
				xCONCEPTOS("DIASP").Total = xTOTAL

			End If
			Exit Function

		Catch ex As Exception
			MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Counts R-type rows in gdtFALTAS, one per row, with the same payroll-type cap.
	''' </summary>
	Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0

			If xCONCEPTOS("DIASR").Capturado = True Then
				xCONCEPTOS("DIASR").Total = xCONCEPTOS("DIASR").Cap1
				Exit Function
			End If

			If gPARAMS02.PagoVigencia = "NO" Then
				Dim xSQL As String
				Dim xROWs() As DataRow
				Dim xFechaInicial As Date
				Dim xFechaFinal As Date

				If gPARAMS02.TipoCorteAusentismo = "A" Then
					xFechaInicial = xPERIODO.FechaCorteInicial
					xFechaFinal = xPERIODO.FechaCorteFinal
				Else
					xFechaInicial = xPERIODO.FechaInicial
					xFechaFinal = xPERIODO.FechaFinal
				End If

				If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
					xFechaInicial = xTRABAJADOR.FechaUltimoMov
				End If


				xSQL = "(cve146='" & xTRABAJADOR.Clave.Trim & "')"
				xSQL = xSQL & " and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "'"
				xSQL = xSQL & " and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "')"
				xSQL = xSQL & " and (tipo ='R')"
				xROWs = MOD_TABLAS.gdtFALTAS.Select(xSQL)

				xTOTAL = xROWs.Length

				' A worker with payroll type "1" and 7 R rows ends up with 6.
				If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then
					xTOTAL = 6
				End If

				xCONCEPTOS("DIASR").Cap1 = xTOTAL
				xCONCEPTOS("DIASR").Total = xTOTAL

			End If
			Exit Function

		Catch ex As Exception
			MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Counts S-type rows in gdtFALTAS with the same payroll-type cap.
	''' </summary>
	Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0

			If xCONCEPTOS("DIASS").Capturado = True Then
				xCONCEPTOS("DIASS").Total = xCONCEPTOS("DIASS").Cap1
				Exit Function
			End If

			If gPARAMS02.PagoVigencia = "NO" Then
				Dim xSQL As String
				Dim xROWs() As DataRow
				Dim xFechaInicial As Date
				Dim xFechaFinal As Date

				If gPARAMS02.TipoCorteAusentismo = "A" Then
					xFechaInicial = xPERIODO.FechaCorteInicial
					xFechaFinal = xPERIODO.FechaCorteFinal
				Else
					xFechaInicial = xPERIODO.FechaInicial
					xFechaFinal = xPERIODO.FechaFinal
				End If

				If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
					xFechaInicial = xTRABAJADOR.FechaUltimoMov
				End If


				xSQL = "(cve146='" & xTRABAJADOR.Clave.Trim & "')"
				xSQL = xSQL & " and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "'"
				xSQL = xSQL & " and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "')"
				xSQL = xSQL & " and (tipo ='S')"
				xROWs = MOD_TABLAS.gdtFALTAS.Select(xSQL)

				xTOTAL = xROWs.Length

				' Once capped, the value is the same number every later consumer of DIASS reads
				' from either field.
				If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xTOTAL > 6 Then
					xTOTAL = 6
				End If

				xCONCEPTOS("DIASS").Cap1 = xTOTAL
				xCONCEPTOS("DIASS").Total = xTOTAL

			End If
			Exit Function

		Catch ex As Exception
			MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Sums five concepts into DAUS. There is no Capturado check, so a hand-captured DAUS is
	''' overwritten whenever PagoVigencia is "NO". It reads whatever the five hold at call time, so
	''' DIASF, DIASO, DIASP, DIASR and DIASS must be computed first, or stale values are summed.
	''' </summary>
	Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0
			Dim xSQL As String
			Dim xROWs() As DataRow

			' When PagoVigencia is not "NO", DAUS keeps its previous Cap1 and Total.
			If gPARAMS02.PagoVigencia = "NO" Then
				Dim xFechaInicial As Date
				Dim xFechaFinal As Date

				If gPARAMS02.TipoCorteAusentismo = "A" Then
					xFechaInicial = xPERIODO.FechaCorteInicial
					xFechaFinal = xPERIODO.FechaCorteFinal
				Else
					xFechaInicial = xPERIODO.FechaInicial
					xFechaFinal = xPERIODO.FechaFinal
				End If

				If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
					xFechaInicial = xTRABAJADOR.FechaUltimoMov
				End If


				' Cap1 and Total are summed separately. Example: DIASF 1, DIASO 0, DIASP 2, DIASR
				' 3 and DIASS 0 give 6 in each field. They differ only if a source concept's Cap1
				' and Total differ.
				xCONCEPTOS("DAUS").Cap1 = xCONCEPTOS("DIASF").Cap1 + xCONCEPTOS("DIASO").Cap1 + xCONCEPTOS("DIASP").Cap1 + xCONCEPTOS("DIASR").Cap1 + xCONCEPTOS("DIASS").Cap1
				xCONCEPTOS("DAUS").Total = xCONCEPTOS("DIASF").Total + xCONCEPTOS("DIASO").Total + xCONCEPTOS("DIASP").Total + xCONCEPTOS("DIASR").Total + xCONCEPTOS("DIASS").Total

			End If
			Exit Function

		Catch ex As Exception
			MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Counts C-type rows in gdtAUSENTISMOSc. Unlike the absence counts, it applies no cap and
	''' writes only Total.
	''' </summary>
	Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0

			If xCONCEPTOS("DIASC").Capturado = True Then
				xCONCEPTOS("DIASC").Total = xCONCEPTOS("DIASC").Cap1
				Exit Function
			End If

			If gPARAMS02.PagoVigencia = "NO" Then
				Dim xSQL As String
				Dim xROWs() As DataRow
				Dim xFechaInicial As Date
				Dim xFechaFinal As Date

				If gPARAMS02.TipoCorteAusentismo = "A" Then
					xFechaInicial = xPERIODO.FechaCorteInicial
					xFechaFinal = xPERIODO.FechaCorteFinal
				Else
					xFechaInicial = xPERIODO.FechaInicial
					xFechaFinal = xPERIODO.FechaFinal
				End If

				If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
					xFechaInicial = xTRABAJADOR.FechaUltimoMov
				End If


				xSQL = "(cve146='" & xTRABAJADOR.Clave.Trim & "')"
				xSQL = xSQL & " and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "'"
				xSQL = xSQL & " and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "')"
				xSQL = xSQL & " and (tipo ='C')"
				xROWs = MOD_TABLAS.gdtAUSENTISMOSc.Select(xSQL)

				xTOTAL = xROWs.Length

				' Cap1 is left untouched. A later read of DIASC's Cap1 sees the earlier or
				' captured value, not this count.
				xCONCEPTOS("DIASC").Total = xTOTAL

			End If
			Exit Function

		Catch ex As Exception
			MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Counts D-type rows in gdtAUSENTISMOSc, uncapped, and stores the count only in Total.
	''' </summary>
	Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0

			If xCONCEPTOS("DDESC").Capturado = True Then
				xCONCEPTOS("DDESC").Total = xCONCEPTOS("DDESC").Cap1
				Exit Function
			End If

			If gPARAMS02.PagoVigencia = "NO" Then
				Dim xSQL As String
				Dim xROWs() As DataRow
				Dim xFechaInicial As Date
				Dim xFechaFinal As Date

				If gPARAMS02.TipoCorteAusentismo = "A" Then
					xFechaInicial = xPERIODO.FechaCorteInicial
					xFechaFinal = xPERIODO.FechaCorteFinal
				Else
					xFechaInicial = xPERIODO.FechaInicial
					xFechaFinal = xPERIODO.FechaFinal
				End If

				If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
					xFechaInicial = xTRABAJADOR.FechaUltimoMov
				End If


				xSQL = "(cve146='" & xTRABAJADOR.Clave.Trim & "')"
				xSQL = xSQL & " and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "'"
				xSQL = xSQL & " and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "')"
				xSQL = xSQL & " and (tipo ='D')"
				xROWs = MOD_TABLAS.gdtAUSENTISMOSc.Select(xSQL)

				xTOTAL = xROWs.Length

				' As with DIASC, only Total changes here, so the two fields can disagree after
				' this call.
				xCONCEPTOS("DDESC").Total = xTOTAL

			End If
			Exit Function

		Catch ex As Exception
			MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Counts X-type rows in gdtAUSENTISMOSc, uncapped, and stores the count only in Total.
	''' </summary>
	Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim xPERIODO As CLS_PERIODO = mPERIODO

			Dim xTOTAL As Integer = 0

			If xCONCEPTOS("DIASX").Capturado = True Then
				xCONCEPTOS("DIASX").Total = xCONCEPTOS("DIASX").Cap1
				Exit Function
			End If

			If gPARAMS02.PagoVigencia = "NO" Then
				Dim xSQL As String
				Dim xROWs() As DataRow
				Dim xFechaInicial As Date
				Dim xFechaFinal As Date

				If gPARAMS02.TipoCorteAusentismo = "A" Then
					xFechaInicial = xPERIODO.FechaCorteInicial
					xFechaFinal = xPERIODO.FechaCorteFinal
				Else
					xFechaInicial = xPERIODO.FechaInicial
					xFechaFinal = xPERIODO.FechaFinal
				End If

				If xTRABAJADOR.FechaUltimoMov >= xFechaInicial And xTRABAJADOR.FechaUltimoMov <= xFechaFinal Then
					xFechaInicial = xTRABAJADOR.FechaUltimoMov
				End If


				xSQL = "(cve146='" & xTRABAJADOR.Clave.Trim & "')"
				xSQL = xSQL & " and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "'"
				xSQL = xSQL & " and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "')"
				xSQL = xSQL & " and (tipo ='X')"
				xROWs = MOD_TABLAS.gdtAUSENTISMOSc.Select(xSQL)

				xTOTAL = xROWs.Length

				' Cap1 keeps its prior value, so a DIASX that was captured and later uncaptured
				' may still carry an old Cap1.
				xCONCEPTOS("DIASX").Total = xTOTAL

			End If
			Exit Function

		Catch ex As Exception
			MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
		End Try
	End Function
	
End Class
