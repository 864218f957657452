' Computes a worker's payroll day counts and writes them into the concept collection passed in.
' These cover absences, rest days, vacations, payroll days, worked days and the seventh day, plus
' a social-welfare total with its exempt cap. Each formula receives a worker, a period and
' concepts keyed by code, writes Cap1 and/or Total, and returns nothing. A concept flagged
' Capturado keeps its captured Cap1 instead of a computed value. Several formulas read totals that
' others write (DNOM reads DVAC, DIASC, SEPD and the absence counts; SEPD reads DNOM and DVIG;
' EX49 reads DNOM), so call order changes results. Any exception is shown in a message box rather
' than raised.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_DECLARACIONES
Imports LORVAVEX.ESPIRIT.MOD_FECHAS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FONACOT
Imports MinetraCore
Imports MinetraLogic

Partial Public Class CLS_CRYSTAL_COL : Implements I_FORMULARIO

#Region "Formulario de Formulas"

#Region "Funciones de Ausentismos"

	''' <summary>
	''' Counts type 'P' rows in gdtFALTAS for this worker inside a date window, one row per day. The
	''' window is the period's cut dates when TipoCorteAusentismo is "A", otherwise its normal
	''' dates. The count is capped at 6 for ClaveTipoNomina "1", so 8 rows give 6 there. When
	''' PagoVigencia is not "NO" and the concept was not captured, DIASP is left unchanged.
	''' </summary>
	Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim mDiasPermisos = 0

			' A captured value takes priority, and its Total mirrors Cap1 so later sums use the
			' captured figure.
			If oConceptos("DIASP").Capturado Then
				oConceptos("DIASP").Total = oConceptos("DIASP").Cap1
			Else
				If gPARAMS02.PagoVigencia = "NO" Then
					Dim MyCondition As String
					Dim colDatosRows() As DataRow
					Dim mFechaInicial As Date
					Dim mFechaFinal As Date
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						mFechaInicial = oPeriodo.FechaCorteInicial
						mFechaFinal = oPeriodo.FechaCorteFinal
					Else
						mFechaInicial = oPeriodo.FechaInicial
						mFechaFinal = oPeriodo.FechaFinal
					End If
					' When the last movement date falls inside the window, the window starts
					' there, so earlier rows are ignored. For example, a window of the 1st to the
					' 15th with a movement on the 10th becomes the 10th to the 15th.
					If (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaInicial) >= 0) And (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaFinal) <= 0) Then
						mFechaInicial = oTrabajador.FechaUltimoMov
					End If

					' The worker key and both dates are embedded as text in a DataTable filter,
					' with the dates in dd/MM/yyyy form; both window ends are inclusive.
					MyCondition = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
					colDatosRows = gdtFALTAS.Select(MyCondition)
					mDiasPermisos = colDatosRows.Length
					' The cap applies only after the whole window is counted, and only to payroll
					' type "1"; other types keep the full count.
					If (oTrabajador.ClaveTipoNomina.Trim = "1") And mDiasPermisos > 6 Then
						mDiasPermisos = 6
					End If
					' Both fields are set so that the DAUS Cap1 sum and the DAUS Total sum see the
					' same count.
					oConceptos("DIASP").Cap1 = mDiasPermisos
					oConceptos("DIASP").Total = mDiasPermisos
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same window, cap and capture rules as the unpaid-permission count, but counts type 'R' rows
	''' of gdtFALTAS into DIASR.
	''' </summary>
	Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim mDiasRetardos = 0

			If oConceptos("DIASR").Capturado Then
				oConceptos("DIASR").Total = oConceptos("DIASR").Cap1
			Else
				If gPARAMS02.PagoVigencia = "NO" Then
					Dim MyCondition As String
					Dim colDatosRows() As DataRow
					Dim mFechaInicial As Date
					Dim mFechaFinal As Date
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						mFechaInicial = oPeriodo.FechaCorteInicial
						mFechaFinal = oPeriodo.FechaCorteFinal
					Else
						mFechaInicial = oPeriodo.FechaInicial
						mFechaFinal = oPeriodo.FechaFinal
					End If
					If (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaInicial) >= 0) And (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaFinal) <= 0) Then
						mFechaInicial = oTrabajador.FechaUltimoMov
					End If

					MyCondition = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
					colDatosRows = gdtFALTAS.Select(MyCondition)
					mDiasRetardos = colDatosRows.Length
					If (oTrabajador.ClaveTipoNomina.Trim = "1") And mDiasRetardos > 6 Then
						mDiasRetardos = 6
					End If
					oConceptos("DIASR").Cap1 = mDiasRetardos
					oConceptos("DIASR").Total = mDiasRetardos
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same window, cap and capture rules as the unpaid-permission count, but counts type 'S' rows
	''' of gdtFALTAS into DIASS.
	''' </summary>
	Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim mDiasSuspendidos = 0

			If oConceptos("DIASS").Capturado Then
				oConceptos("DIASS").Total = oConceptos("DIASS").Cap1
			Else
				If gPARAMS02.PagoVigencia = "NO" Then
					Dim MyCondition As String
					Dim colDatosRows() As DataRow
					Dim mFechaInicial As Date
					Dim mFechaFinal As Date
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						mFechaInicial = oPeriodo.FechaCorteInicial
						mFechaFinal = oPeriodo.FechaCorteFinal
					Else
						mFechaInicial = oPeriodo.FechaInicial
						mFechaFinal = oPeriodo.FechaFinal
					End If
					If (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaInicial) >= 0) And (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaFinal) <= 0) Then
						mFechaInicial = oTrabajador.FechaUltimoMov
					End If

					MyCondition = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
					colDatosRows = gdtFALTAS.Select(MyCondition)
					mDiasSuspendidos = colDatosRows.Length

					If (oTrabajador.ClaveTipoNomina.Trim = "1") And mDiasSuspendidos > 6 Then
						mDiasSuspendidos = 6
					End If
					oConceptos("DIASS").Cap1 = mDiasSuspendidos
					oConceptos("DIASS").Total = mDiasSuspendidos
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, Cap1 with Cap1 and Total with Total. It
	''' must run after those five are filled. It ignores DAUS's own Capturado flag and does nothing
	''' unless PagoVigencia is "NO". The DNOM and SEPD formulas later overwrite DAUS.Total with a
	''' wider sum that also includes DINCAP, DIASM and DIAST.
	''' </summary>
	Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim mDiasAusentismos = 0

			If gPARAMS02.PagoVigencia = "NO" Then
				Dim MyCondition As String
				Dim colDatosRows() As DataRow
				Dim mFechaInicial As Date
				Dim mFechaFinal As Date
				If gPARAMS02.TipoCorteAusentismo = "A" Then
					mFechaInicial = oPeriodo.FechaCorteInicial
					mFechaFinal = oPeriodo.FechaCorteFinal
				Else
					mFechaInicial = oPeriodo.FechaInicial
					mFechaFinal = oPeriodo.FechaFinal
				End If
				If (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaInicial) >= 0) And (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaFinal) <= 0) Then
					mFechaInicial = oTrabajador.FechaUltimoMov
				End If

				oConceptos("DAUS").Cap1 = oConceptos("DIASF").Cap1 + oConceptos("DIASO").Cap1 + oConceptos("DIASP").Cap1 + oConceptos("DIASR").Cap1 + oConceptos("DIASS").Cap1
				oConceptos("DAUS").Total = oConceptos("DIASF").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
			End If
		Catch ex As Exception
			MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Counts type 'C' rows of gdtAUSENTISMOSc in the usual window. It writes only Total and
	''' applies no cap of 6. Cap1 keeps whatever it held unless the concept was captured.
	''' </summary>
	Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim mDiasPermisos = 0

			If oConceptos("DIASC").Capturado Then
				oConceptos("DIASC").Total = oConceptos("DIASC").Cap1
			Else
				If gPARAMS02.PagoVigencia = "NO" Then
					Dim MyCondition As String
					Dim colDatosRows() As DataRow
					Dim mFechaInicial As Date
					Dim mFechaFinal As Date
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						mFechaInicial = oPeriodo.FechaCorteInicial
						mFechaFinal = oPeriodo.FechaCorteFinal
					Else
						mFechaInicial = oPeriodo.FechaInicial
						mFechaFinal = oPeriodo.FechaFinal
					End If
					If (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaInicial) >= 0) And (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaFinal) <= 0) Then
						mFechaInicial = oTrabajador.FechaUltimoMov
					End If

					MyCondition = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
					colDatosRows = gdtAUSENTISMOSc.Select(MyCondition)
					mDiasPermisos = colDatosRows.Length
					oConceptos("DIASC").Total = mDiasPermisos
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Counts type 'D' rows of gdtAUSENTISMOSc into DDESC.Total, with the same window and capture
	''' rules as DIASC and no cap.
	''' </summary>
	Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim mDiasDescanso = 0

			If oConceptos("DDESC").Capturado Then
				oConceptos("DDESC").Total = oConceptos("DDESC").Cap1
			Else
				If gPARAMS02.PagoVigencia = "NO" Then
					Dim MyCondition As String
					Dim colDatosRows() As DataRow
					Dim mFechaInicial As Date
					Dim mFechaFinal As Date
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						mFechaInicial = oPeriodo.FechaCorteInicial
						mFechaFinal = oPeriodo.FechaCorteFinal
					Else
						mFechaInicial = oPeriodo.FechaInicial
						mFechaFinal = oPeriodo.FechaFinal
					End If
					If (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaInicial) >= 0) And (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaFinal) <= 0) Then
						mFechaInicial = oTrabajador.FechaUltimoMov
					End If

					MyCondition = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
					colDatosRows = gdtAUSENTISMOSc.Select(MyCondition)
					mDiasDescanso = colDatosRows.Length
					oConceptos("DDESC").Total = mDiasDescanso
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Counts type 'X' rows of gdtAUSENTISMOSc into DIASX.Total, with the same window and capture
	''' rules as DIASC and no cap.
	''' </summary>
	Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim mDiasDescanso = 0

			If oConceptos("DIASX").Capturado Then
				oConceptos("DIASX").Total = oConceptos("DIASX").Cap1
			Else
				If gPARAMS02.PagoVigencia = "NO" Then
					Dim MyCondition As String
					Dim colDatosRows() As DataRow
					Dim mFechaInicial As Date
					Dim mFechaFinal As Date
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						mFechaInicial = oPeriodo.FechaCorteInicial
						mFechaFinal = oPeriodo.FechaCorteFinal
					Else
						mFechaInicial = oPeriodo.FechaInicial
						mFechaFinal = oPeriodo.FechaFinal
					End If
					If (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaInicial) >= 0) And (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaFinal) <= 0) Then
						mFechaInicial = oTrabajador.FechaUltimoMov
					End If

					MyCondition = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
					colDatosRows = gdtAUSENTISMOSc.Select(MyCondition)
					mDiasDescanso = colDatosRows.Length
					oConceptos("DIASX").Total = mDiasDescanso
				End If
			End If

		Catch ex As Exception
			MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Counts type 'V' rows of gdtVACACIONES, which uses different column names, into DVAC.Total.
	''' The window choice is driven by TipoCorteVacaciones rather than TipoCorteAusentismo. It runs
	''' whatever PagoVigencia says.
	''' </summary>
	Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim oPeriodo As CLS_PERIODO = mPERIODO
			Dim mDiasVacaciones = 0

			If oConceptos("DVAC").Capturado Then
				oConceptos("DVAC").Total = oConceptos("DVAC").Cap1
			Else
				Dim MyCondition As String
				Dim colDatosRows() As DataRow
				Dim mFechaInicial As Date
				Dim mFechaFinal As Date
				If gPARAMS02.TipoCorteVacaciones = "A" Then
					mFechaInicial = oPeriodo.FechaCorteInicial
					mFechaFinal = oPeriodo.FechaCorteFinal
				Else
					mFechaInicial = oPeriodo.FechaInicial
					mFechaFinal = oPeriodo.FechaFinal
				End If
				' The start is moved to the last movement date as in the absence counts, so
				' vacation days before it are excluded.
				If (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaInicial) >= 0) And (DateTime.Compare(oTrabajador.FechaUltimoMov, mFechaFinal) <= 0) Then
					mFechaInicial = oTrabajador.FechaUltimoMov
				End If

				MyCondition = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
				colDatosRows = gdtVACACIONES.Select(MyCondition)
				mDiasVacaciones = colDatosRows.Length
				oConceptos("DVAC").Total = mDiasVacaciones
			End If

		Catch ex As Exception
			MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sets the payroll days DNOM. The order of precedence is a captured DNOM (also copied into
	''' DVIG.Total), then a captured DVIG, then a computation that depends on PagoVigencia. Under
	''' "NO" with 15 worked days, SEPD 2.5, DVAC 2, DIASC 0 and absences totalling 2, the result is
	''' 15 + 2.5 − 2 − 2 = 13.5. The result is never negative.
	''' </summary>
	Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim oTrabajador As CLS_TRABAJADORc
		Dim oPeriodo As CLS_PERIODO
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS
		Dim mDiasAusentismo As Double = 0
		Dim mDiasIncapacidades As Double = 0
		Dim mDiasTrabajados As Double = 0
		Try
			oTrabajador = mTRABAJADOR
			oPeriodo = mPERIODO
			oConceptos = mCONCEPTOS
			If oConceptos("DNOM").Capturado Then
				oConceptos("DNOM").Total = oConceptos("DNOM").Cap1 'SI SE CAPTURÓ EL DATO ENTONCES
				oConceptos("DVIG").Total = oConceptos("DNOM").Cap1 'SI SE CAPTURÓ EL DATO ENTONCES TOMAR EL MISMO VALOR PARA DVIG
			Else
				If oConceptos("DVIG").Capturado Then
					oConceptos("DNOM").Total = oConceptos("DVIG").Total
				Else
					If gPARAMS02.PagoVigencia = "SI" Then
						' Both subtracted accumulators are still zero here, so the "SI" result is
						' DiasTrabajados − DVAC + SEPD. With 15, 2 and 2.5 that gives 15.5.
						oConceptos("DNOM").Total = oTrabajador.DiasTrabajados - oConceptos("DVAC").Total
						mDiasTrabajados = oConceptos("DNOM").Total
						'-----------------------------------------------------------------------------------
						' RESTAR LOS DIAS DE VACACIONES (DVAC)
						'-----------------------------------------------------------------------------------
						oConceptos("DNOM").Total = mDiasTrabajados - (mDiasAusentismo + mDiasIncapacidades) + oConceptos("SEPD").Total
					Else
						'DIAS TRABAJADOS  +  SEPTIMO DIA
						mDiasTrabajados = oTrabajador.DiasTrabajados + oConceptos("SEPD").Total
						'DIAS DE VACACIONES U OTRO DESCANSO PAGADOS (DVAC,DIASC)
						mDiasIncapacidades = oConceptos("DVAC").Total + oConceptos("DIASC").Total
						'DIAS DE AUSENTISMO
						mDiasAusentismo = oConceptos("DIASF").Total + oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total

						' Paid vacation and paid-permission days come off first, with a floor at
						' zero before absences are subtracted. mDiasAusentismo is computed above
						' but DAUS is what gets subtracted below.
						oConceptos("DNOM").Total = mDiasTrabajados - mDiasIncapacidades
						If oConceptos("DNOM").Total < 0 Then oConceptos("DNOM").Total = 0
						' Copies each absence Total into Cap1, including values that came from a
						' capture, so the DAUS Cap1 sum below agrees with the Total sum.
						oConceptos("DIASF").Cap1 = oConceptos("DIASF").Total
						oConceptos("DINCAP").Cap1 = oConceptos("DINCAP").Total
						oConceptos("DIASM").Cap1 = oConceptos("DIASM").Total
						oConceptos("DIAST").Cap1 = oConceptos("DIAST").Total
						oConceptos("DIASO").Cap1 = oConceptos("DIASO").Total
						oConceptos("DIASP").Cap1 = oConceptos("DIASP").Total
						oConceptos("DIASR").Cap1 = oConceptos("DIASR").Total
						oConceptos("DIASS").Cap1 = oConceptos("DIASS").Total
						' DAUS here covers eight concepts, including DINCAP, DIASM and DIAST,
						' which the standalone DAUS formula leaves out.
						oConceptos("DAUS").Cap1 = oConceptos("DINCAP").Cap1 + oConceptos("DIASM").Cap1 + oConceptos("DIAST").Cap1 + oConceptos("DIASF").Cap1 + oConceptos("DIASO").Cap1 + oConceptos("DIASP").Cap1 + oConceptos("DIASR").Cap1 + oConceptos("DIASS").Cap1
						oConceptos("DAUS").Total = oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total + oConceptos("DIASF").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
						oConceptos("DAUS").Total = oConceptos("DIASF").Total + oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
						' Subtracting DAUS can go below zero, for example 3 − 5 = −2. The check
						' after the branches raises that to 0.
						oConceptos("DNOM").Total = oConceptos("DNOM").Total - oConceptos("DAUS").Total
					End If
				End If
			End If
			' This floor applies to every path, including captured values, so a captured negative
			' DNOM ends as 0.
			If oConceptos("DNOM").Total < 0 Then oConceptos("DNOM").Total = 0
		Catch ex As Exception
			MessageBox.Show("c_DNOM_DiasDeNomina(" & oTrabajador.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Adds to concept 49 the Total of every type "P" concept listed in ConceptosPrevisionSocial.
	''' It then caps EX49 at a daily value times the base days. The daily value is the UMA when
	''' concept 49 has AplicaUma "SI", otherwise the minimum wage. DNOM and DPEND must already be
	''' computed.
	''' </summary>
	Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim oTrabajador As CLS_TRABAJADORc
		Dim oPeriodo As CLS_PERIODO
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS

		Try
			oTrabajador = mTRABAJADOR
			oPeriodo = mPERIODO
			oConceptos = mCONCEPTOS

			' CInt rounds to the nearest integer, with halves going to the even neighbour, so 13.5
			' days become 14 and 14.5 become 14.
			Dim mDiasBase As Integer = CInt(oConceptos("DNOM").Total + oConceptos("DPEND").Total)
			Dim mValorUMA As Double = IIf(oConceptos("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
			Dim mTopeMaximoPrevision As Double = mValorUMA * mDiasBase
			' The cap is truncated toward zero through Decimal, so 100.50 × 15 = 1507.5 becomes
			' 1507.
			mTopeMaximoPrevision = CDbl(Decimal.Truncate(New Decimal(mTopeMaximoPrevision)))
			Dim cncPevision As CLS_CONCEPTO
			Dim MyString As String
			For Each cncPevision In mCONCEPTOS
				MyString = cncPevision.Clave.Trim & ","
				' Spaces are removed and a comma is prefixed, so a key matches only where the list
				' has it between commas. For list "10,20," and key 20, the search is for ",20," in
				' ",10,20,", which also keeps key 1 from matching 10. InStr's position is combined
				' with the boolean by a bitwise And (True is −1), so any found position passes
				' when the type is "P".
				If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & MyString) And cncPevision.TipoConcepto.Trim = "P" Then
					' The loop adds onto whatever 49.Total already held, so running it twice for
					' one worker doubles the sum.
					oConceptos("49").Total += cncPevision.Total
				End If
			Next
			' EX49 receives the 49 total, limited to the maximum computed above.
			oConceptos("EX49").Total = Math.Min(oConceptos("49").Total, mTopeMaximoPrevision)
		Catch ex As Exception
			MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Alternative DVAC source taken from the worker's DiasVacaciones instead of the vacation
	''' table. A captured DVAC is applied only when Cap1 is nonzero. A non-positive DiasVacaciones
	''' leaves DVAC.Total as it was, so a previous count is kept rather than zeroed.
	''' </summary>
	Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Dim mDiasVacaciones As Integer
		Dim oTrabajador As CLS_TRABAJADORc
		Dim oPeriodo As CLS_PERIODO
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS
		Dim mDiasTrabajados As Integer = 0
		Try
			oTrabajador = mTRABAJADOR
			oPeriodo = mPERIODO
			oConceptos = mCONCEPTOS
			If oConceptos("DVAC").Capturado Then
				If oConceptos("DVAC").Cap1 <> 0 Then oConceptos("DVAC").Total = oConceptos("DVAC").Cap1
			Else
				mDiasVacaciones = oTrabajador.DiasVacaciones
				If mDiasVacaciones > 0 Then
					oConceptos("DVAC").Total = mDiasVacaciones
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Worked days DVIG equal DiasTrabajados minus the paid rest days DVAC, DIASC and DPXP, floored
	''' at zero. For example, 15 − (2 + 1 + 0) = 12. A captured DVIG uses Cap1 as is.
	''' </summary>
	Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim oTrabajador As CLS_TRABAJADORc
		Dim oPeriodo As CLS_PERIODO
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS
		Dim mDiasIncapacidades As Double = 0
		Dim mDiasAusentismo As Double = 0
		Dim mMes As Integer = 0
		Try
			oTrabajador = mTRABAJADOR
			oPeriodo = mPERIODO
			oConceptos = mCONCEPTOS
			If oConceptos("DVIG").Capturado Then
				oConceptos("DVIG").Total = oConceptos("DVIG").Cap1
			Else
				mDiasIncapacidades = oConceptos("DVAC").Total + oConceptos("DIASC").Total + oConceptos("DPXP").Total 'DESCANSOS PAGADOS
				mDiasAusentismo = oConceptos("DIASF").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
				mMes = Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
				oConceptos("DVIG").Total = oTrabajador.DiasTrabajados - mDiasIncapacidades
				If gPARAMS02.PagoVigencia = "NO" Then
					' Under "NO", for a period whose category starts with "Q", absences exceeding
					' the worked days reset DVIG to the full DiasTrabajados. The paid-rest
					' deduction is then dropped.
					If Mid(oPeriodo.Categoria, 1, 1) = "Q" And mDiasAusentismo > oTrabajador.DiasTrabajados Then
						oConceptos("DVIG").Total = oTrabajador.DiasTrabajados
					End If
				End If
				If oConceptos("DVIG").Total < 0 Then oConceptos("DVIG").Total = 0
			End If
		Catch ex As Exception
			MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTrabajador.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sets the seventh-day concept to one sixth of the payroll days in Cap1 and one sixth of the
	''' worked days in Total. For example, DNOM 12 gives a Cap1 of 2. A 7-day period zeroes both.
	''' DNOM also reads SEPD.Total, so whichever of the two runs first sees the other's earlier
	''' value.
	''' </summary>
	Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim oTrabajador As CLS_TRABAJADORc
		Dim oPeriodo As CLS_PERIODO
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS
		Dim mDiasAusentismo = 0

		Try
			oTrabajador = mTRABAJADOR
			oPeriodo = mPERIODO
			oConceptos = mCONCEPTOS
			Dim mSeptimoDia
			If gPARAMS02.PagoVigencia = "NO" Then
				mSeptimoDia = oConceptos("DNOM").Total / 6
			Else
				mSeptimoDia = oConceptos("DVIG").Total / 6
			End If
			oConceptos("SEPD").Cap1 = oConceptos("DNOM").Total / 6
			oConceptos("SEPD").Total = oConceptos("DVIG").Total / 6
			' Only a period of exactly 7 days is zeroed; other lengths keep the one-sixth share.
			If oPeriodo.Dias = 7 Then
				oConceptos("SEPD").Cap1 = 0
				oConceptos("SEPD").Total = 0
			End If
			' This formula also rewrites DAUS.Total. Under "NO" it uses the eight-concept absence
			' sum; otherwise it uses a fixed 7.
			If gPARAMS02.PagoVigencia = "NO" Then
				oConceptos("DAUS").Total = oConceptos("DIASF").Total + oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
			Else
				oConceptos("DAUS").Total = 7
			End If
		Catch ex As Exception
			MessageBox.Show("c_SEPD_SeptimoDia (" & oTrabajador.Clave.Trim & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sets DAUS.Total from Cap1 when DAUS was captured or Cap1 is nonzero. Otherwise it uses the
	''' worker's own DiasAusentismo. A Cap1 left by an earlier absence sum therefore wins over the
	''' worker's figure.
	''' </summary>
	Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
		Try
			Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
			Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			If (oConceptos("DAUS").Cap1 <> 0) Or oConceptos("DAUS").Capturado Then
				oConceptos("DAUS").Total = oConceptos("DAUS").Cap1
			Else
				oConceptos("DAUS").Total = oTrabajador.DiasAusentismo
			End If
		Catch ex As Exception
			MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
		End Try
	End Function

#End Region
#End Region

End Class
