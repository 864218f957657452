' Computes per-worker payroll day counts and one exempt/taxable split, writing each result into an
' entry of the concept collection keyed by code such as "DVAC" or "DNOM", mostly its Total and
' sometimes its Cap1, Exento or Gravado. The absence counters filter the global table
' gdtAUSENTISMOSc by worker key, a date window and a one-letter type, and count the matching rows
' as days; a concept flagged Capturado takes its Cap1 value instead. The derived methods for DVIG,
' DNOM, SEPD and 49 only read totals that other methods have already written, so their results
' depend on the order in which the caller runs them. The global gPARAMS02 settings PagoVigencia,
' TipoCorteAusentismo and TipoCorteVacaciones switch between branches. Every method catches its
' own exceptions and shows them in a message box instead of passing them on.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_WELMEDEX
        Implements I_FORMULARIO

        'Conceptos
        Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
			' Counts paid-leave days as absence rows of type 'C'. The function returns no value;
			' its result is the DIASC total.
			Dim xDiasAusentismo As Integer
			Dim xTrabajador As CLS_TRABAJADORc
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Dim xPeriodo As CLS_PERIODO
			Dim xFechaIni As Date
			Dim xFechaFin As Date
			Dim xSQLW As String
			Dim xrDataRow() As DataRow
			Try
				xTrabajador = mTRABAJADOR
				xConceptos = mCONCEPTOS
				xPeriodo = mPERIODO
				xDiasAusentismo = 0

				' A captured value overrides the computed one: Cap1 is copied to Total and the
				' query is skipped.
				If xConceptos("DIASC").Capturado = True Then
					xConceptos("DIASC").Total = xConceptos("DIASC").Cap1
					Exit Function
				End If

				' The count is made only when PagoVigencia is "NO"; otherwise the DIASC total is
				' left as it was on entry.
				If gPARAMS02.PagoVigencia = "NO" Then
					' Type "A" takes the window from the period's cut-off dates; any other value
					' uses the period's own start and end dates.
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						xFechaIni = xPeriodo.FechaCorteInicial
						xFechaFin = xPeriodo.FechaCorteFinal
					Else
						xFechaIni = xPeriodo.FechaInicial
						xFechaFin = xPeriodo.FechaFinal
					End If

					' A last movement date inside the window moves the start forward, so earlier
					' days are not counted; e.g. a window from the 1st to the 15th with a movement
					' on the 10th counts only rows dated the 10th to the 15th.
					If xTrabajador.FechaUltimoMov >= xFechaIni And xTrabajador.FechaUltimoMov <= xFechaFin Then
						xFechaIni = xTrabajador.FechaUltimoMov
					End If
					' Both date bounds are inclusive, and each matching row counts as one day, so
					' the row count is the day total.
					xSQLW = "(cve146='" & xTrabajador.Clave.Trim & "') and (fha194>='" & Format(xFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFin, "dd/MM/yyyy") & "') and (tipo ='C')"
					xrDataRow = gdtAUSENTISMOSc.Select(xSQLW)
					xDiasAusentismo = xrDataRow.Length
					xConceptos("DIASC").Total = xDiasAusentismo
				End If
			Catch ex As Exception
				MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
			End Try
		End Function

		''' <summary>
		''' Same steps as the DIASC counter, but it counts rows of type 'D' into DDESC.
		''' </summary>
		Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
													   ByVal mPERIODO As CLS_PERIODO,
													   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
			Dim xDiasAusentismo As Integer
			Dim xTrabajador As CLS_TRABAJADORc
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Dim xPeriodo As CLS_PERIODO
			Dim xFechaIni As Date
			Dim xFechaFin As Date
			Dim xSQLW As String
			Dim xrDataRow() As DataRow
			Try
				xTrabajador = mTRABAJADOR
				xConceptos = mCONCEPTOS
				xPeriodo = mPERIODO
				xDiasAusentismo = 0

				If xConceptos("DDESC").Capturado = True Then
					xConceptos("DDESC").Total = xConceptos("DDESC").Cap1
					Exit Function
				End If

				If gPARAMS02.PagoVigencia = "NO" Then
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						xFechaIni = xPeriodo.FechaCorteInicial
						xFechaFin = xPeriodo.FechaCorteFinal
					Else
						xFechaIni = xPeriodo.FechaInicial
						xFechaFin = xPeriodo.FechaFinal
					End If

					If xTrabajador.FechaUltimoMov >= xFechaIni And xTrabajador.FechaUltimoMov <= xFechaFin Then
						xFechaIni = xTrabajador.FechaUltimoMov
					End If
					xSQLW = "(cve146='" & xTrabajador.Clave.Trim & "') and (fha194>='" & Format(xFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFin, "dd/MM/yyyy") & "') and (tipo ='D')"
					xrDataRow = gdtAUSENTISMOSc.Select(xSQLW)
					xDiasAusentismo = xrDataRow.Length
					xConceptos("DDESC").Total = xDiasAusentismo
				End If
			Catch ex As Exception
				MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
			End Try
		End Function

		''' <summary>
		''' Same steps as the DIASC counter, but it counts rows of type 'X' into DIASX.
		''' </summary>
		Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
															   ByVal mPERIODO As CLS_PERIODO,
															   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
			Dim xDiasAusentismo As Integer
			Dim xTrabajador As CLS_TRABAJADORc
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Dim xPeriodo As CLS_PERIODO
			Dim xFechaIni As Date
			Dim xFechaFin As Date
			Dim xSQLW As String
			Dim xrDataRow() As DataRow
			Try
				xTrabajador = mTRABAJADOR
				xConceptos = mCONCEPTOS
				xPeriodo = mPERIODO
				xDiasAusentismo = 0

				If xConceptos("DIASX").Capturado = True Then
					xConceptos("DIASX").Total = xConceptos("DIASX").Cap1
					Exit Function
				End If

				If gPARAMS02.PagoVigencia = "NO" Then
					If gPARAMS02.TipoCorteAusentismo = "A" Then
						xFechaIni = xPeriodo.FechaCorteInicial
						xFechaFin = xPeriodo.FechaCorteFinal
					Else
						xFechaIni = xPeriodo.FechaInicial
						xFechaFin = xPeriodo.FechaFinal
					End If

					If xTrabajador.FechaUltimoMov >= xFechaIni And xTrabajador.FechaUltimoMov <= xFechaFin Then
						xFechaIni = xTrabajador.FechaUltimoMov
					End If
					xSQLW = "(cve146='" & xTrabajador.Clave.Trim & "') and (fha194>='" & Format(xFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFin, "dd/MM/yyyy") & "') and (tipo ='X')"
					xrDataRow = gdtAUSENTISMOSc.Select(xSQLW)
					xDiasAusentismo = xrDataRow.Length
					xConceptos("DIASX").Total = xDiasAusentismo
				End If
			Catch ex As Exception
				MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
			End Try
		End Function

		''' <summary>
		''' Counts type 'V' rows into DVAC. Unlike the three counters above, it has no Capturado
		''' check, runs whatever PagoVigencia holds, and picks its window with TipoCorteVacaciones.
		''' </summary>
		Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
												   ByVal mPERIODO As CLS_PERIODO,
												   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
			Dim xDiasAusentismo As Integer
			Dim xTrabajador As CLS_TRABAJADORc
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Dim xPeriodo As CLS_PERIODO
			Dim xFechaIni As Date
			Dim xFechaFin As Date
			Dim xSQLW As String
			Dim xrDataRow() As DataRow
			Try
				xTrabajador = mTRABAJADOR
				xConceptos = mCONCEPTOS
				xPeriodo = mPERIODO
				xDiasAusentismo = 0

				If gPARAMS02.TipoCorteVacaciones = "A" Then
					xFechaIni = xPeriodo.FechaCorteInicial
					xFechaFin = xPeriodo.FechaCorteFinal
				Else
					xFechaIni = xPeriodo.FechaInicial
					xFechaFin = xPeriodo.FechaFinal
				End If

				If xTrabajador.FechaUltimoMov >= xFechaIni And xTrabajador.FechaUltimoMov <= xFechaFin Then
					xFechaIni = xTrabajador.FechaUltimoMov
				End If
				xSQLW = "(cve146='" & xTrabajador.Clave.Trim & "') and (fha194>='" & Format(xFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFin, "dd/MM/yyyy") & "') and (tipo ='V')"
				xrDataRow = gdtAUSENTISMOSc.Select(xSQLW)
				xDiasAusentismo = xrDataRow.Length
				xConceptos("DVAC").Total = xDiasAusentismo
			Catch ex As Exception
				MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
			End Try
		End Function

		''' <summary>
		''' Derives the payable days from the worker's DiasTrabajados, the vacation and paid-leave
		''' totals and the SEPD total, so those concepts must already hold their totals when this
		''' runs.
		''' </summary>
		Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
			Dim xDiasTrabajados As Double = 0.0
			Dim xDiasAusentismo As Double = 0.0
			Dim xDiasNomina As Double = 0.0
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Dim xPeriodo As CLS_PERIODO
			Dim xTrabajador As CLS_TRABAJADORc
			Try
				xTrabajador = mTRABAJADOR
				xPeriodo = mPERIODO
				xConceptos = mCONCEPTOS

				' A captured DNOM also forces DVIG to the same captured value.
				If xConceptos("DNOM").Capturado = True Then
					xConceptos("DNOM").Total = xConceptos("DNOM").Cap1
					xConceptos("DVIG").Total = xConceptos("DNOM").Cap1
					Exit Function
				End If

				' In this branch both local sums are still zero, so the result works out to
				' DiasTrabajados - DVAC + SEPD; e.g. 7 - 2 + 1 = 6.
				If gPARAMS02.PagoVigencia = "SI" Then
					xConceptos("DNOM").Total = xTrabajador.DiasTrabajados - xConceptos("DVAC").Total
					xDiasNomina = xConceptos("DNOM").Total
					xConceptos("DNOM").Total = xDiasNomina - (xDiasTrabajados + xDiasAusentismo) + xConceptos("SEPD").Total
				Else
					' Pay type "1" with more than 6 DVIG days starts from a base of 6; e.g. DVIG 7
					' and SEPD 1 give a base of 7 before vacation and paid-leave days are taken
					' off.
					If xTrabajador.ClaveTipoNomina.Trim = "1" And xConceptos("DVIG").Total > 6 Then
						xDiasNomina = 6 + xConceptos("SEPD").Total
					Else
						xDiasNomina = xTrabajador.DiasTrabajados + xConceptos("SEPD").Total
					End If

					xDiasTrabajados = xConceptos("DVAC").Total + xConceptos("DIASC").Total
					xDiasAusentismo = xConceptos("DIASF").Total + xConceptos("DINCAP").Total + xConceptos("DIASM").Total + xConceptos("DIAST").Total + xConceptos("DIASO").Total + xConceptos("DIASP").Total + xConceptos("DIASR").Total + xConceptos("DIASS").Total

					' Continuing that example with DVAC 2 and DIASC 1 gives 7 - 3 = 4. Only
					' vacation and paid-leave days are taken off here; the absence sum feeds DAUS
					' below.
					xConceptos("DNOM").Total = xDiasNomina - xDiasTrabajados

					' Pay type "1" is capped at 6 days and every type is floored at zero.
					If xTrabajador.ClaveTipoNomina.Trim = "1" And xConceptos("DNOM").Total > 6 Then xConceptos("DNOM").Total = 6
					If xConceptos("DNOM").Total < 0 Then xConceptos("DNOM").Total = 0

					' Snapshots each absence concept's current total into its Cap1, so later code
					' can see these values after the totals change.
					xConceptos("DIASF").Cap1 = xConceptos("DIASF").Total
					xConceptos("DINCAP").Cap1 = xConceptos("DINCAP").Total
					xConceptos("DIASM").Cap1 = xConceptos("DIASM").Total
					xConceptos("DIAST").Cap1 = xConceptos("DIAST").Total
					xConceptos("DIASO").Cap1 = xConceptos("DIASO").Total
					xConceptos("DIASP").Cap1 = xConceptos("DIASP").Total
					xConceptos("DIASR").Cap1 = xConceptos("DIASR").Total
					xConceptos("DIASS").Cap1 = xConceptos("DIASS").Total

					' DAUS.Cap1 keeps the five-concept sum that leaves out DINCAP, DIASM and
					' DIAST, while DAUS.Total ends as the eight-concept sum set two lines below.
					xConceptos("DAUS").Cap1 = xConceptos("DIASF").Cap1 + xConceptos("DIASO").Cap1 + xConceptos("DIASP").Cap1 + xConceptos("DIASR").Cap1 + xConceptos("DIASS").Cap1
					xConceptos("DAUS").Total = xConceptos("DIASF").Total + xConceptos("DIASO").Total + xConceptos("DIASP").Total + xConceptos("DIASR").Total + xConceptos("DIASS").Total
					' DVIG is replaced by the clamped DNOM only when PagoVigencia is exactly "NO";
					' other non-"SI" values leave DVIG unchanged.
					If gPARAMS02.PagoVigencia = "NO" Then xConceptos("DVIG").Total = xConceptos("DNOM").Total
					xConceptos("DAUS").Total = xConceptos("DIASF").Total + xConceptos("DINCAP").Total + xConceptos("DIASM").Total + xConceptos("DIAST").Total + xConceptos("DIASO").Total + xConceptos("DIASP").Total + xConceptos("DIASR").Total + xConceptos("DIASS").Total
				End If
				' The zero floor applies after either branch, so in the "SI" branch a DVAC larger
				' than DiasTrabajados plus SEPD gives 0 instead of a negative count.
				If xConceptos("DNOM").Total < 0 Then xConceptos("DNOM").Total = 0
			Catch ex As Exception
				MessageBox.Show("c_DNOM_DiasDeNomina(" & xTrabajador.Clave.Trim & "): " & ex.Message)
			End Try
		End Function

		''' <summary>
		''' Adds up the concepts named in the comma-separated ConceptosPrevisionSocial setting into
		''' concept 49, then splits that sum into an exempt part, capped at the minimum wage times
		''' the payable days, and a taxable part.
		''' </summary>
		Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
			Dim xTrabajador As CLS_TRABAJADORc
			Dim xPeriodo As CLS_PERIODO
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Dim xBaseExento As Double
			Dim xTopeSalarioMin As Double
			Dim xValor As Double
			Dim xItem As Object
			Dim xDias As Integer
			Try
				xTrabajador = mTRABAJADOR
				xPeriodo = mPERIODO
				xConceptos = mCONCEPTOS

				' Assigning the Double sum to an Integer rounds it to the nearest whole number,
				' with halves going to the even neighbour; e.g. 5.5 becomes 6 and 4.5 becomes 4.
				xDias = xConceptos("DNOM").Total + xConceptos("DPEND").Total
				xValor = GetSalarioMinimo_(xTrabajador, xPeriodo)
				xTopeSalarioMin = xValor * xDias
				' The cap is truncated, not rounded; e.g. 248.93 × 6 = 1493.58 becomes 1493.
				xTopeSalarioMin = CDbl(Decimal.Truncate(xTopeSalarioMin))

				' Entries are trimmed and empty ones dropped. Each listed code's Total is added to
				' 49's Total, which is not reset first, so any amount already in 49 is kept and a
				' code listed twice is added twice.
				For Each xItem In gPARAMS02.ConceptosPrevisionSocial.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
					xConceptos("49").Total += xConceptos.Item(CStr(xItem).Trim).Total
				Next

				' The exempt part is the smaller of the sum and the cap; e.g. a sum of 2000 with a
				' cap of 1493 gives 1493 exempt and 507 taxable.
				xBaseExento = IIf(xConceptos("49").Total <= xTopeSalarioMin, xConceptos("49").Total, xTopeSalarioMin)

				xConceptos("EX49").Total = xBaseExento
				' EXEN and PGR1 are added to rather than set, so they keep any amount they already
				' held.
				xConceptos("EXEN").Total += xConceptos("EX49").Total
				xConceptos("PGR1").Total += xConceptos("49").Total - xConceptos("EX49").Total
				xConceptos("49").Exento = xBaseExento
				xConceptos("49").Gravado = xConceptos("49").Total - xConceptos("49").Exento
			Catch ex As Exception
				MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
			End Try
		End Function

		Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
							   ByVal mPERIODO As CLS_PERIODO,
							   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
							   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
							   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
							   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
			Dim xTrabajador As CLS_TRABAJADORc
			Dim xPeriodo As CLS_PERIODO
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Dim xDiasVac As Integer = 0
			Try
				xTrabajador = mTRABAJADOR
				xPeriodo = mPERIODO
				xConceptos = mCONCEPTOS

				' A captured nonzero Cap1 wins, and a captured zero leaves DVAC untouched.
				' Otherwise the worker's DiasVacaciones is used only when it is positive.
				If xConceptos("DVAC").Capturado Then
					If xConceptos("DVAC").Cap1 <> 0 Then xConceptos("DVAC").Total = xConceptos("DVAC").Cap1
				Else
					xDiasVac = xTrabajador.DiasVacaciones
					If xDiasVac > 0 Then xConceptos("DVAC").Total = xDiasVac
				End If
			Catch ex As Exception
				MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
			End Try
		End Function

		''' <summary>
		''' Computes the days in force as DiasTrabajados minus the vacation, paid-leave, rest and
		''' DPXP totals, then deducts absences under the pay-type rules below.
		''' </summary>
		Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
			Dim xDiasTrabajados As Double = 0.0
			Dim xDiasAusentismo As Double = 0.0
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Dim xPeriodo As CLS_PERIODO
			Dim xTrabajador As CLS_TRABAJADORc
			Try
				xTrabajador = mTRABAJADOR
				xPeriodo = mPERIODO
				xConceptos = mCONCEPTOS

				If xConceptos("DVIG").Capturado = True Then
					xConceptos("DVIG").Total = xConceptos("DVIG").Cap1
					Exit Function
				End If

				xDiasTrabajados = xConceptos("DVAC").Total + xConceptos("DIASC").Total + xConceptos("DDESC").Total + xConceptos("DPXP").Total
				xDiasAusentismo = xConceptos("DIASF").Total + xConceptos("DINCAP").Total + xConceptos("DIASM").Total + xConceptos("DIAST").Total + xConceptos("DIASO").Total + xConceptos("DIASP").Total + xConceptos("DIASR").Total + xConceptos("DIASS").Total

				xConceptos("DVIG").Total = xTrabajador.DiasTrabajados - xDiasTrabajados

				' Pay type "1" is capped at 6; e.g. 7 worked days with no deductions gives 6.
				If xTrabajador.ClaveTipoNomina.Trim = "1" And xConceptos("DVIG").Total > 6 Then xConceptos("DVIG").Total = 6

				If gPARAMS02.PagoVigencia = "NO" Then
					' When PagoVigencia is "NO", reaching 6 absence days on type "1" or 15 on type
					' "2" sets the total to that number. Below those thresholds the absences are
					' subtracted; e.g. 6 - 2 = 4.
					If xTrabajador.ClaveTipoNomina.Trim = "1" And xDiasAusentismo >= 6 Then
						xConceptos("DVIG").Total = 6
					ElseIf xTrabajador.ClaveTipoNomina.Trim = "2" And xDiasAusentismo >= 15 Then
						xConceptos("DVIG").Total = 15
					Else
						xConceptos("DVIG").Total -= xDiasAusentismo
					End If
				End If

				If xConceptos("DVIG").Total < 0 Then xConceptos("DVIG").Total = 0
			Catch ex As Exception
				MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & xTrabajador.Clave.Trim & "): " & ex.Message)
			End Try
		End Function

		''' <summary>
		''' Reads the DNOM and DVIG totals, so they should already be computed, and derives the
		''' seventh-day share from them before scaling the day concepts.
		''' </summary>
		Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
			Dim xTrabajador As CLS_TRABAJADORc
			Dim xPeriodo As CLS_PERIODO
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Dim xValor As Object
			Dim xDiasAusentismo As Integer = 0

			Try
				xTrabajador = mTRABAJADOR
				xPeriodo = mPERIODO
				xConceptos = mCONCEPTOS

				If gPARAMS02.PagoVigencia = "NO" Then
					xValor = xConceptos("DNOM").Total / 6
				Else
					xValor = xConceptos("DVIG").Total / 6
				End If

				' The share is one sixth of the days: Cap1 holds DNOM/6 and Total holds DVIG/6;
				' e.g. DVIG 6 gives 1 and DNOM 4 gives about 0.667.
				xConceptos("SEPD").Cap1 = xConceptos("DNOM").Total / 6
				xConceptos("SEPD").Total = xConceptos("DVIG").Total / 6

				' Scaling happens only when PagoVigencia is "NO" and DAUS is below 7. In every
				' other case DAUS is simply set to 7 and the day concepts are left unchanged.
				If gPARAMS02.PagoVigencia = "NO" And xConceptos("DAUS").Total < 7 Then
					' Each total of at least 1 is multiplied by 1.1666, and anything below 1,
					' fractions included, becomes 0; e.g. 3 becomes 3.4998 and 0.5 becomes 0.
					xConceptos("DIASF").Total = IIf(xConceptos("DIASF").Total >= 1, xConceptos("DIASF").Total * 1.1666, 0)
					xConceptos("DIASM").Total = IIf(xConceptos("DIASM").Total >= 1, xConceptos("DIASM").Total * 1.1666, 0)
					xConceptos("DIAST").Total = IIf(xConceptos("DIAST").Total >= 1, xConceptos("DIAST").Total * 1.1666, 0)
					xConceptos("DIASO").Total = IIf(xConceptos("DIASO").Total >= 1, xConceptos("DIASO").Total * 1.1666, 0)
					xConceptos("DIASP").Total = IIf(xConceptos("DIASP").Total >= 1, xConceptos("DIASP").Total * 1.1666, 0)
					xConceptos("DIASR").Total = IIf(xConceptos("DIASR").Total >= 1, xConceptos("DIASR").Total * 1.1666, 0)
					xConceptos("DIASS").Total = IIf(xConceptos("DIASS").Total >= 1, xConceptos("DIASS").Total * 1.1666, 0)

					xConceptos("DIASC").Total = IIf(xConceptos("DIASC").Total >= 1, xConceptos("DIASC").Total * 1.1666, 0)
					xConceptos("DDESC").Total = IIf(xConceptos("DDESC").Total >= 1, xConceptos("DDESC").Total * 1.1666, 0)
					xConceptos("DIASX").Total = IIf(xConceptos("DIASX").Total >= 1, xConceptos("DIASX").Total * 1.1666, 0)
					xConceptos("DVAC").Total = IIf(xConceptos("DVAC").Total >= 1, xConceptos("DVAC").Total * 1.1666, 0)

					' DAUS is rebuilt from the scaled totals; DINCAP enters it unscaled because it
					' is not multiplied above.
					xConceptos("DAUS").Total = xConceptos("DIASF").Total + xConceptos("DINCAP").Total + xConceptos("DIASM").Total + xConceptos("DIAST").Total + xConceptos("DIASO").Total + xConceptos("DIASP").Total + xConceptos("DIASR").Total + xConceptos("DIASS").Total
				Else
					xConceptos("DAUS").Total = 7
				End If
			Catch ex As Exception
				MessageBox.Show("c_SEPD_SeptimoDia (" & xTrabajador.Clave.Trim & "): " & ex.Message)
			End Try
		End Function

		Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
													 ByVal mPERIODO As CLS_PERIODO,
													 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
													 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
													 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
													 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

			Dim xTrabajador As CLS_TRABAJADORc
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Try
				xTrabajador = mTRABAJADOR
				xConceptos = mCONCEPTOS

				' A nonzero Cap1 or the Capturado flag makes Cap1 the total, so a captured zero
				' gives 0 rather than the worker's DiasAusentismo.
				If xConceptos("DAUS").Cap1 <> 0 Or xConceptos("DAUS").Capturado Then
					xConceptos("DAUS").Total = xConceptos("DAUS").Cap1
				Else
					xConceptos("DAUS").Total = xTrabajador.DiasAusentismo
				End If
			Catch ex As Exception
				MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
			End Try
		End Function

		''' <summary>
		''' Counts type 'PE' rows from the worker's own absence table into DPE. It uses only the
		''' period's start and end dates, with no cut-off option and no last-movement adjustment.
		''' </summary>
		Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										   ByVal mPERIODO As CLS_PERIODO,
										   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
										   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
										   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
										   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
			Dim xDiasAusentismo As Integer
			Dim xTrabajador As CLS_TRABAJADORc
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Dim xPeriodo As CLS_PERIODO
			Dim xSQLW As String
			Dim xrDataRow() As DataRow
			Dim xTbl As DataTable
			Try
				xTrabajador = mTRABAJADOR
				xConceptos = mCONCEPTOS
				xPeriodo = mPERIODO
				MessageBox.Show("FechaInicial : " & xPeriodo.FechaInicial & "   FechaFinal : " & xPeriodo.FechaFinal)

				xTbl = xTrabajador.GetAusentismos
				' With no table the count stays at its default of 0, and DPE is still written.
				If xTbl IsNot Nothing Then
					' The #...# date literals in a DataTable filter are read in month/day/year
					' order, which is why this filter uses MM/dd/yyyy and not the dd/MM/yyyy text
					' of the counters above.
					xSQLW = "(fecha_ausentismo>=#" & Format(xPeriodo.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(xPeriodo.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
					xrDataRow = xTbl.Select(xSQLW)
					xDiasAusentismo = xrDataRow.Length
				End If
				MessageBox.Show("FechaInicial : " & xPeriodo.FechaInicial & "   FechaFinal : " & xPeriodo.FechaFinal & "  total: " & xDiasAusentismo)
				xConceptos("DPE").Total = xDiasAusentismo
			Catch ex As Exception
				MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
			End Try
		End Function

		Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
													 ByVal mPERIODO As CLS_PERIODO,
													 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
													 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
													 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
													 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

			Dim xConceptos As CLS_COLLECTION_CONCEPTOS
			Try

				xConceptos = mCONCEPTOS
				' Sets DDESC from the worker's DiasDescanso with no capture check, so whichever of
				' this method and c_DDESC_DiasDeDescanso runs later decides the total.
				xConceptos("DDESC").Total = mTRABAJADOR.DiasDescanso

			Catch ex As Exception
				MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
			End Try

		End Function

		Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										  ByVal mPERIODO As CLS_PERIODO,
										  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
										  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
										  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
										  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
			Dim xConceptos As CLS_COLLECTION_CONCEPTOS

			Try
				xConceptos = mCONCEPTOS

				' Uses the same override rule as DAUS: a nonzero Cap1 or the Capturado flag wins,
				' otherwise the worker's DiasIncapacidad is used.
				If xConceptos("DINCAP").Cap1 <> 0 Or xConceptos("DINCAP").Capturado Then
					xConceptos("DINCAP").Total = xConceptos("DINCAP").Cap1
				Else
					xConceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
				End If

			Catch ex As Exception
				MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
			End Try

		End Function

	End Class

End Namespace
