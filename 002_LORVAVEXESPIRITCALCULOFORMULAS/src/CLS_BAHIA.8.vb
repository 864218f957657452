' Computes one payroll concept per function for a single worker and period, reading earlier
' results from the shared concept collection and writing new totals back into it. None of the
' functions returns a value, so callers get Nothing and must read the collection afterwards. The
' functions depend on each other through that collection. Day counts such as DVAC, DINCAP, DAUS
' and DDESC feed DVIG, DNOM and SEPD, and these in turn feed the social-welfare exemption and the
' IMSS and INFONAVIT provisions, so the call order decides every result. Each function catches its
' own exceptions and shows a message box, and any totals already written before the error stay in
' place. Option Strict Off lets Double totals go into Integer locals, where they are rounded.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT.MOD_FECHAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_BAHIA
	Implements I_FORMULARIO


	''' <summary>
	''' Counts vacation absences ('V' rows) for this worker in the global absence table and stores
	''' the count in DVAC. It overwrites any value DVAC already holds.
	''' </summary>
	Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		Dim dblDias As Integer
		Try
			Dim dtmFechaIni As Date 'Fecha inicial total
			Dim dtmFechaFin As Date 'Fecha final total
			Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim PERIODO As CLS_PERIODO = mPERIODO
			Dim drAUSENTISMOS() As DataRow
			Dim strExpression As String
			dblDias = 0

			' With cut type "A" the window uses the period's cut-off dates, and with any other
			' value it uses the ordinary period dates.
			If gPARAMs02.TipoCorteVacaciones = "A" Then
				dtmFechaIni = PERIODO.FechaCorteInicial
				dtmFechaFin = PERIODO.FechaCorteFinal
			Else
				dtmFechaIni = PERIODO.FechaInicial
				dtmFechaFin = PERIODO.FechaFinal
			End If

			' A last movement inside the window moves the window start forward to it. For example,
			' a window of 01/03 to 15/03 with a movement on 10/03 counts only 10/03 to 15/03. A
			' movement outside the window leaves the window unchanged.
			If TRABAJADOR.FechaUltimoMov >= dtmFechaIni And TRABAJADOR.FechaUltimoMov <= dtmFechaFin Then
				dtmFechaIni = TRABAJADOR.FechaUltimoMov
			End If

			' Single quotes in the key are doubled so the DataTable filter stays valid. Dates are
			' written as dd/MM/yyyy text, and the comparison is made against fha194 in that form.
			strExpression = "(cve146='" & TRABAJADOR.Clave.Trim().Replace("'", "''") & "') " & _
				 "and (fha194>='" & Format(dtmFechaIni, "dd/MM/yyyy") & "' " & _
				 "and fha194<='" & Format(dtmFechaFin, "dd/MM/yyyy") & "') and (tipo ='V')"
			drAUSENTISMOS = gdtAUSENTISMOSc.Select(strExpression)
			dblDias = drAUSENTISMOS.Length
			' The row count is the number of days, so each matching row is taken as one vacation
			' day.
			CONCEPTOS.Item("DVAC").Total = dblDias
		Catch ex As Exception
			MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Derives the days to pay (DNOM) from days worked, the seventh-day concept SEPD and vacation
	''' days. A manual capture overrides the calculation and also sets DVIG.
	''' </summary>
	Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim dblTotal As Double = 0
		Dim dblTotalVacaciones As Double = 0
		Dim dblTotalFaltas As Double = 0


		Try
			Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim PERIODO As CLS_PERIODO = mPERIODO
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			' A captured DNOM copies Cap1 into both DNOM and DVIG and skips every other step,
			' including the copies of the absence totals into Cap1.
			If CONCEPTOS.Item("DNOM").Capturado = True Then
				CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Cap1
				CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DNOM").Cap1
			Else
				If gPARAMs02.PagoVigencia = "SI" Then
					CONCEPTOS.Item("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
					dblTotal = CONCEPTOS.Item("DNOM").Total
					' The two accumulators are still zero here, so with PagoVigencia "SI" the
					' result is DiasTrabajados - DVAC + SEPD.
					CONCEPTOS.Item("DNOM").Total = dblTotal - (dblTotalVacaciones + dblTotalFaltas) + CONCEPTOS.Item("SEPD").Total
				Else
					' For payroll type "1", DVIG is read as it stands from any earlier
					' calculation. When it exceeds 6, the base is capped at 6 plus the seventh
					' day.
					If TRABAJADOR.ClaveTipoNomina.Trim = "1" And CONCEPTOS.Item("DVIG").Total > 6 Then
						dblTotal = 6 + CONCEPTOS.Item("SEPD").Total
					Else
						dblTotal = TRABAJADOR.DiasTrabajados + CONCEPTOS.Item("SEPD").Total
					End If

					' Vacation-type days here are DVAC plus DIASC, and only these are subtracted
					' from the base. For example, type "1" with DVIG 7, SEPD 1 and DVAC 2 gives a
					' base of 7 and DNOM 5.
					dblTotalVacaciones = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total
					dblTotalFaltas = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total +
					 CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total +
					 CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total +
					 CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

					CONCEPTOS.Item("DNOM").Total = dblTotal - dblTotalVacaciones

					' Type "1" is capped again after the subtraction. For example, with DVAC 0
					' that same case gives 7, which becomes 6.
					If TRABAJADOR.ClaveTipoNomina.Trim = "1" And CONCEPTOS.Item("DNOM").Total > 6 Then CONCEPTOS.Item("DNOM").Total = 6
					If CONCEPTOS.Item("DNOM").Total < 0 Then CONCEPTOS.Item("DNOM").Total = 0
					' The absence totals are copied into Cap1 so that later steps can see the
					' values in use at this point.
					CONCEPTOS.Item("DIASF").Cap1 = CONCEPTOS.Item("DIASF").Total
					CONCEPTOS.Item("DINCAP").Cap1 = CONCEPTOS.Item("DINCAP").Total
					CONCEPTOS.Item("DIASM").Cap1 = CONCEPTOS.Item("DIASM").Total
					CONCEPTOS.Item("DIAST").Cap1 = CONCEPTOS.Item("DIAST").Total
					CONCEPTOS.Item("DIASO").Cap1 = CONCEPTOS.Item("DIASO").Total
					CONCEPTOS.Item("DIASP").Cap1 = CONCEPTOS.Item("DIASP").Total
					CONCEPTOS.Item("DIASR").Cap1 = CONCEPTOS.Item("DIASR").Total
					CONCEPTOS.Item("DIASS").Cap1 = CONCEPTOS.Item("DIASS").Total
					' DAUS.Cap1 adds only five of the absence kinds. DINCAP, DIASM and DIAST are
					' left out.
					CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DIASF").Cap1 +
				 CONCEPTOS.Item("DIASO").Cap1 +
				 CONCEPTOS.Item("DIASP").Cap1 +
				 CONCEPTOS.Item("DIASR").Cap1 +
				 CONCEPTOS.Item("DIASS").Cap1

					CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total +
					 CONCEPTOS.Item("DIASO").Total +
					 CONCEPTOS.Item("DIASP").Total +
					 CONCEPTOS.Item("DIASR").Total +
					 CONCEPTOS.Item("DIASS").Total

					' DVIG follows DNOM only when the setting is exactly "NO". Any other value
					' apart from "SI" leaves DVIG as it was.
					If gPARAMs02.PagoVigencia = "NO" Then CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DNOM").Total
					' This replaces the DAUS total set just above with the sum of all eight
					' absence kinds. As a result, DAUS.Total can exceed DAUS.Cap1 by DINCAP +
					' DIASM + DIAST.
					CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total +
						 CONCEPTOS.Item("DINCAP").Total +
						 CONCEPTOS.Item("DIASM").Total +
						 CONCEPTOS.Item("DIAST").Total +
						 CONCEPTOS.Item("DIASO").Total +
						 CONCEPTOS.Item("DIASP").Total +
						 CONCEPTOS.Item("DIASR").Total +
						 CONCEPTOS.Item("DIASS").Total

				End If
				' This clamp covers both branches, and mainly the "SI" branch, which has no clamp
				' of its own.
				If CONCEPTOS.Item("DNOM").Total < 0 Then CONCEPTOS.Item("DNOM").Total = 0
			End If

		Catch ex As Exception
			MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Adds the configured social-welfare concepts into concept 49 and splits the sum into an
	''' exempt part, capped at minimum wage times paid days, and a taxed part.
	''' </summary>
	Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim PERIODO As CLS_PERIODO = mPERIODO
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			Dim conPrevisioSocial As Object
			Dim dblExcento As Double
			Dim dblLimite As Double
			Dim dblSM As Double
			Dim dblCantidadSM As Integer
			' The Integer local rounds DNOM + DPEND to a whole number of days.
			dblCantidadSM = CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total
			dblSM = GetSalarioMinimo_(TRABAJADOR, PERIODO)
			' Fractions are dropped from the limit. For example, a minimum wage of 100.5 over 7
			' days gives 703.5, which becomes 703.
			dblLimite = dblSM * dblCantidadSM
			dblLimite = Decimal.Truncate(dblLimite)
			' Each listed concept is added onto whatever 49 already holds, so calling this twice
			' in one calculation counts the concepts twice.
			For Each conPrevisioSocial In gPARAMs02.ConceptosPrevisionSocial
				CONCEPTOS.Item("49").Total = _
				 CONCEPTOS.Item("49").Total + _
				 CONCEPTOS.Item(conPrevisioSocial).Total
			Next
			' The exempt part is the smaller of total and limit. For example, a total of 900
			' against a limit of 703 gives 703 exempt and 197 taxed.
			dblExcento = IIf(CONCEPTOS.Item("49").Total <= dblLimite, _
				CONCEPTOS.Item("49").Total, _
				dblLimite)
			CONCEPTOS.Item("EX49").Total = dblExcento
			' EXEN and PGR1 are running sums shared with other concepts, so this adds to them
			' rather than setting them.
			CONCEPTOS.Item("EXEN").Total = CONCEPTOS.Item("EXEN").Total + CONCEPTOS.Item("EX49").Total
			CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Total + (CONCEPTOS.Item("49").Total - CONCEPTOS.Item("EX49").Total)
			CONCEPTOS.Item("49").Exento = dblExcento
			CONCEPTOS.Item("49").Gravado = CONCEPTOS.Item("49").Total - CONCEPTOS.Item("49").Exento
		Catch ex As Exception
			MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Fills DVAC from a captured value or from the worker's vacation days, and leaves DVAC
	''' unchanged when neither gives a usable number.
	''' </summary>
	Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim intDiasVacaciones As Integer = 0
		Dim intTipoNomina As Integer
		Try


			Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim PERIODO As CLS_PERIODO = mPERIODO
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			' A captured DVAC whose Cap1 is zero keeps the DVAC total it already had.
			If CONCEPTOS.Item("DVAC").Capturado = True Then
				If CONCEPTOS.Item("DVAC").Cap1 <> 0 Then
					CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
				End If

			Else
				' The local receives the worker's vacation days despite its name. Zero or negative
				' values leave DVAC untouched.
				intTipoNomina = TRABAJADOR.DiasVacaciones
				If intTipoNomina > 0 Then
					CONCEPTOS.Item("DVAC").Total = intTipoNomina
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Computes the days in force (DVIG) as days worked minus vacation-type days, with caps per
	''' payroll type. Absences are subtracted only when PagoVigencia is "NO".
	''' </summary>
	Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim dblTotal As Double = 0
		Dim dblTotalVacaciones As Double = 0
		Dim dblTotalFaltas As Double = 0
		' The worker is declared outside Try so the Catch block can put the worker's key in the
		' message.
		Dim TRABAJADOR As CLS_TRABAJADORc

		Try
			TRABAJADOR = mTRABAJADOR
			Dim PERIODO As CLS_PERIODO = mPERIODO
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			If CONCEPTOS.Item("DVIG").Capturado = True Then
				CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
			Else
				' Rest days (DDESC) count here like vacation, while DPXP reduces the amount
				' subtracted.
				dblTotalVacaciones = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DDESC").Total - CONCEPTOS.Item("DPXP").Total
				dblTotalFaltas = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total +
					CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total +
					CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total +
					CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
				' For example, with 7 days worked and no vacation-type days, DVIG is 7, and type
				' "1" then caps it at 6.
				CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - dblTotalVacaciones

				If TRABAJADOR.ClaveTipoNomina.Trim = "1" And CONCEPTOS.Item("DVIG").Total > 6 Then CONCEPTOS.Item("DVIG").Total = 6

				' When absences reach the full period, DVIG is set to the period length (6 for
				' type "1", 15 for type "2") instead of being reduced. For example, type "1" with
				' 2 absences gives 6 - 2 = 4, while 6 absences gives 6.
				If gPARAMs02.PagoVigencia = "NO" Then
					If TRABAJADOR.ClaveTipoNomina.Trim = "1" And dblTotalFaltas >= 6 Then
						CONCEPTOS.Item("DVIG").Total = 6
					ElseIf TRABAJADOR.ClaveTipoNomina.Trim = "2" And dblTotalFaltas >= 15 Then
						CONCEPTOS.Item("DVIG").Total = 15
					Else
						CONCEPTOS.Item("DVIG").Total -= dblTotalFaltas
					End If
				End If


				' Negative results, such as heavy vacation-type days, are floored at zero.
				If CONCEPTOS.Item("DVIG").Total < 0 Then CONCEPTOS.Item("DVIG").Total = 0
			End If


		Catch ex As Exception
			MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim() & "): " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Derives the seventh-day concept SEPD as one sixth of the paid days. With PagoVigencia "NO"
	''' it also scales every absence-type day count by 1.1666.
	''' </summary>
	Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim intSEPD As Integer = 0
		Dim TRABAJADOR As CLS_TRABAJADORc
		Dim dblSEPD As Double = 0

		Try
			TRABAJADOR = mTRABAJADOR
			Dim PERIODO As CLS_PERIODO = mPERIODO
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			If gPARAMs02.PagoVigencia = "NO" Then
				dblSEPD = CONCEPTOS.Item("DNOM").Total / 6
			Else
				dblSEPD = CONCEPTOS.Item("DVIG").Total / 6
			End If

			' Cap1 keeps DNOM/6 and Total keeps DVIG/6 whatever the setting. For example, DVIG 6
			' gives SEPD 1, and DVIG 3 gives 0.5.
			CONCEPTOS.Item("SEPD").Cap1 = CONCEPTOS.Item("DNOM").Total / 6
			CONCEPTOS.Item("SEPD").Total = CONCEPTOS.Item("DVIG").Total / 6

			' Counts of 1 or more are multiplied, and anything below 1 becomes 0. For example,
			' DIASF 3 becomes 3.4998, and 0.5 becomes 0. The counts are multiplied again on every
			' call, so this must run once per calculation.
			If gPARAMs02.PagoVigencia = "NO" Then
				CONCEPTOS.Item("DIASF").Total = IIf(CONCEPTOS.Item("DIASF").Total >= 1, CONCEPTOS.Item("DIASF").Total * 1.1666, 0)
				CONCEPTOS.Item("DIASM").Total = IIf(CONCEPTOS.Item("DIASM").Total >= 1, CONCEPTOS.Item("DIASM").Total * 1.1666, 0)
				CONCEPTOS.Item("DIAST").Total = IIf(CONCEPTOS.Item("DIAST").Total >= 1, CONCEPTOS.Item("DIAST").Total * 1.1666, 0)
				CONCEPTOS.Item("DIASO").Total = IIf(CONCEPTOS.Item("DIASO").Total >= 1, CONCEPTOS.Item("DIASO").Total * 1.1666, 0)
				CONCEPTOS.Item("DIASP").Total = IIf(CONCEPTOS.Item("DIASP").Total >= 1, CONCEPTOS.Item("DIASP").Total * 1.1666, 0)
				CONCEPTOS.Item("DIASR").Total = IIf(CONCEPTOS.Item("DIASR").Total >= 1, CONCEPTOS.Item("DIASR").Total * 1.1666, 0)
				CONCEPTOS.Item("DIASS").Total = IIf(CONCEPTOS.Item("DIASS").Total >= 1, CONCEPTOS.Item("DIASS").Total * 1.1666, 0)
				CONCEPTOS.Item("DIASC").Total = IIf(CONCEPTOS.Item("DIASC").Total >= 1, CONCEPTOS.Item("DIASC").Total * 1.1666, 0)
				CONCEPTOS.Item("DDESC").Total = IIf(CONCEPTOS.Item("DDESC").Total >= 1, CONCEPTOS.Item("DDESC").Total * 1.1666, 0)
				CONCEPTOS.Item("DIASX").Total = IIf(CONCEPTOS.Item("DIASX").Total >= 1, CONCEPTOS.Item("DIASX").Total * 1.1666, 0)
				CONCEPTOS.Item("DVAC").Total = IIf(CONCEPTOS.Item("DVAC").Total >= 1, CONCEPTOS.Item("DVAC").Total * 1.1666, 0)

				' DAUS is rebuilt from the scaled counts. DINCAP is added but was not scaled
				' above.
				CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total +
					 CONCEPTOS.Item("DINCAP").Total +
					 CONCEPTOS.Item("DIASM").Total +
					 CONCEPTOS.Item("DIAST").Total +
					 CONCEPTOS.Item("DIASO").Total +
					 CONCEPTOS.Item("DIASP").Total +
					 CONCEPTOS.Item("DIASR").Total +
					 CONCEPTOS.Item("DIASS").Total
			End If

		Catch ex As Exception
			MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim() & "): " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Takes DAUS from a manual capture when one exists and otherwise from the worker's absence
	''' days.
	''' </summary>
	Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' A nonzero Cap1 counts as a capture even without the flag. A set flag with Cap1 zero
			' forces DAUS to 0.
			If CONCEPTOS.Item("DAUS").Cap1 <> 0 Or CONCEPTOS.Item("DAUS").Capturado Then
				CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DAUS").Cap1
			Else
				CONCEPTOS.Item("DAUS").Total = TRABAJADOR.DiasAusentismo
			End If
		Catch ex As Exception
			MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Counts the worker's special-permission ('PE') absence rows between the period's start and
	''' end dates, inclusive, and stores the count in DPE.
	''' </summary>
	Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim drRows() As DataRow
		Dim strExpresion As String
		Dim dbtAusentismos As DataTable
		Dim intDias As Integer
		Try
			Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim PERIODO As CLS_PERIODO = mPERIODO

			System.Diagnostics.Debug.WriteLine("FechaInicial : " & PERIODO.FechaInicial & "   FechaFinal : " & PERIODO.FechaFinal)

			' If the worker has no absence table, the count stays 0 and DPE is still overwritten
			' with 0.
			dbtAusentismos = TRABAJADOR.GetAusentismos()
			If dbtAusentismos IsNot Nothing Then
				' The #MM/dd/yyyy# form is the DataTable expression syntax for date literals, so
				' the comparison here is by date.
				strExpresion = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
				drRows = dbtAusentismos.Select(strExpresion)
				intDias = drRows.Length
			End If

			System.Diagnostics.Debug.WriteLine("FechaInicial : " & PERIODO.FechaInicial & "   FechaFinal : " & PERIODO.FechaFinal & "  total: " & intDias)
			CONCEPTOS.Item("DPE").Total = intDias
		Catch ex As Exception
			MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Copies the worker's rest days into DDESC unconditionally, with no manual-capture check.
	''' </summary>
	Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			CONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

		Catch ex As Exception
			MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Takes DINCAP from a manual capture or from the worker's incapacity days, using the same rule
	''' as DAUS.
	''' </summary>
	Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			' A nonzero Cap1 or a set capture flag wins, even when Cap1 is zero.
			If CONCEPTOS.Item("DINCAP").Cap1 <> 0 Or CONCEPTOS.Item("DINCAP").Capturado Then
				CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
			Else
				CONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
			End If
		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes the IMSS provision from dated rate percentages and the worker's
	''' employer-registration risk rate. It stores the totals in PROIV, PROCV and PIMSP.
	''' </summary>
	Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim PERIODO As CLS_PERIODO = mPERIODO
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim Cuota As Double
			Dim CuotaC25 As Double
			Dim CuotaEx3 As Double
			Dim CuotaGM As Double
			Dim CuotaGMc25 As Double
			Dim CuotaDer As Double
			Dim CuotaRT As Double
			Dim FaltasImss As Integer
			Dim CuotaIV As Double
			Dim CuotaIVc25 As Double
			Dim CuotaCV As Double
			Dim APINF As Double
			Dim dblInfonavit As Double
			Dim CuotaGuarderia As Double
			Dim CuotaGuarderiaC25 As Double
			Dim CuotaRetiro As Double
			Dim ApInfonavit As Double
			Dim IvSt As Double
			Dim dr() As DataRow
			Dim RIESGODELTRABAJO As Double
			Dim FaltasSueldo As Integer
			Dim cfp As Double
			Dim dbplimite As Double
			Dim SM As Double
			Dim SMC25 As Double
			Dim SMDF As Double
			Dim SMDFC3 As Double
			Dim row As DataRow

			' The caps are multiples of this base wage: 3 times for the excess fee and 25 times
			' for the capped bases.
			SMDF = gPARAMs02.SalarioMinimoDf
			SMC25 = SMDF * 25
			SMDFC3 = SMDF * 3

			' Rows are sorted newest first, so the rates come from the latest FECHA not after
			' the period's start date. If there is no row, every rate stays 0 and only the
			' RIESGO_TRABAJO part can be nonzero.
			dr = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")

			If dr.Length > 0 Then
				row = dr(0)
				cfp = CDbl(row("cfp"))
				CuotaC25 = CDbl(row("cpp"))
				CuotaIV = CDbl(row("pdp"))
				CuotaGM = CDbl(row("crpp"))
				CuotaDer = CDbl(row("ivp"))
				CuotaGuarderia = CDbl(row("guard"))
				IvSt = CDbl(row("ivst"))
				' Only these three columns turn a DBNull into 0. A null in any of the other rate
				' columns makes CDbl throw, and the Catch block then ends the provision.
				CuotaRT = CDbl(IIf(Not IsDBNull(row("retiro")), row("retiro"), 0))
				CuotaIVc25 = CDbl(IIf(Not IsDBNull(row("cvp")), row("cvp"), 0))
				APINF = CDbl(IIf(Not IsDBNull(row("APINF")), row("APINF"), 0))
			End If

			' The Integer locals round the totals. For example, a DAUS of 3.4998 after seventh-day
			' scaling becomes 3.
			FaltasImss = CONCEPTOS.Item("DAUS").Total
			FaltasSueldo = CONCEPTOS.Item("DINCAP").Total
			' Takes the risk rate from the first registration row for the worker's key. A worker
			' with no row contributes a risk part of 0.
			dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Replace("'", "''") & "'")
			If dr.Length > 0 Then
				row = dr(0)
				RIESGODELTRABAJO = row("RIESGO_TRABAJO")
			Else
				RIESGODELTRABAJO = 0
			End If

			'cfp
			Cuota = SMDF * (PERIODO.Dias - FaltasSueldo) * (cfp / 100)
			' Only pay above 3 base wages is charged. For example, with a base of 100, pay of 350,
			' 15 days and 1 incapacity day, the fee is 50 × 14 × cpp%.
			If TRABAJADOR.SueldoIntegrado > SMDFC3 Then
				CuotaEx3 = (TRABAJADOR.SueldoIntegrado - (SMDFC3)) * (PERIODO.Dias - FaltasSueldo) * (CuotaC25 / 100)
			Else
				CuotaEx3 = 0
			End If
			' The parts from this line and the next are charged on full integrated pay over days
			' net of incapacity only.
			CuotaRT = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias - FaltasSueldo) * (CuotaIV / 100)
			CuotaGMc25 = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias - FaltasSueldo) * (CuotaGM / 100)
			' The risk part, like the parts after it, also removes absence days from the charged
			' days.
			CuotaRetiro = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (FaltasSueldo + FaltasImss)) * (RIESGODELTRABAJO / 100)

			' At 25 base wages or more, the charged pay is replaced by the base wage times the
			' ivst factor. In the example above, 350 is below 2,500, so integrated pay is used.
			If TRABAJADOR.SueldoIntegrado >= SMC25 Then
				CuotaIV = (SMDF * IvSt) * (PERIODO.Dias - (FaltasSueldo + FaltasImss)) * (CuotaDer / 100)
			Else
				CuotaIV = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (FaltasSueldo + FaltasImss)) * (CuotaDer / 100)
			End If

			' The nursery part uses the same net days as the risk part, without a 25-wage cap.
			CuotaGuarderia = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (FaltasSueldo + FaltasImss)) * (CuotaGuarderia / 100)

			If TRABAJADOR.SueldoIntegrado >= SMC25 Then
				CuotaCV = (SMDF * IvSt) * (PERIODO.Dias - (FaltasSueldo + FaltasImss)) * (CuotaIVc25 / 100)
				dblInfonavit = (SMDF * IvSt) * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) * (APINF / 100)
			Else
				CuotaCV = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (FaltasSueldo + FaltasImss)) * (CuotaIVc25 / 100)
				dblInfonavit = TRABAJADOR.SueldoIntegrado * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) * (APINF / 100)
			End If

			CONCEPTOS.Item("PROIV").Total = CuotaIV
			CONCEPTOS.Item("PROCV").Total = CuotaCV
			' PIMSP is the sum of the eight parts, and it replaces any earlier total.
			CONCEPTOS.Item("PIMSP").Total = Cuota + CuotaEx3 + CuotaRT + CuotaGMc25 + CuotaRetiro + CuotaIV + CuotaGuarderia + CuotaCV
		Catch ex As Exception
			MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Computes the INFONAVIT provision as 5% of integrated pay over the period days minus
	''' absences.
	''' </summary>
	Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
			Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
			Dim Faltas As Integer
			' The Integer local rounds the DAUS total to whole days.
			Faltas = CONCEPTOS.Item("DAUS").Total
			' For example, pay of 350 over 15 days with 2 absences gives 350 × 13 × 0.05 = 227.5.
			CONCEPTOS.Item("PINFP").Total = TRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - Faltas) * (5 / 100)
		Catch ex As Exception
			MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
		End Try
	End Function

End Class
