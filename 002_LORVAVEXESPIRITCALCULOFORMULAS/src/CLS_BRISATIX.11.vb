' Calculates individual payroll concepts for one worker and one period. Each routine reads the
' captured inputs of a concept (Capturado, Cap1 to Cap3) in the shared concept collection and
' writes that concept's Total. Most deductions simply copy Cap1. Others derive the total from the
' daily wage, the annual bimonthly accumulation, a stored overdraft lookup, or a count of rows in
' the global absence and incapacity tables filtered by worker key and date range. d_66 reads
' concept 56's Total, and d_REDO reads TOTA and adjusts DEDU, so both must run after those
' concepts are computed. Every routine catches its own exceptions and shows a message box, so a
' failure leaves that concept's values as they were and lets the calculation continue.
Option Strict Off
Option Explicit On

Partial Public Class CLS_BRISATIX
	Implements I_FORMULARIO
	'
	'#
	Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
		Try
			With mCONCEPTOS
				' Total is written only when the concept was captured; otherwise it keeps whatever
				' value it already had, as in the other Capturado-guarded routines below.
				If .Item("65A").Capturado Then
					.Item("65A").Total = .Item("65A").Cap1
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
		End Try
	End Function
	'
	Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' Cap1 is treated as a number of days priced at the daily wage, plus Cap2 as a
				' fixed amount, and Capturado is not checked. For example, Cap1 = 2, SueldoDiario
				' = 300 and Cap2 = 50 give 2 * 300 + 50 = 650.
				.Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
			End With
		Catch ex As Exception
			MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
		End Try
	End Function
	'
	Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("65C").Capturado Then
					.Item("65C").Total = .Item("65C").Cap1
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
		End Try
	End Function
	'
	Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' Copies Cap1 unconditionally, so an uncaptured concept gets whatever Cap1 holds,
				' normally zero; the same pattern repeats for 67A, 67B, 69, 73, 85 and 86.
				.Item("65F").Total = .Item("65F").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
		End Try
	End Function
	'
	Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mPERIODO
					With mCONCEPTOS
						' No housing insurance is charged when concept 56 totals zero. This
						' depends on 56 having been calculated earlier in the same collection.
						If .Item("56").Total = 0 Then
							.Item("66").Total = 0
						Else
							'
							If .Item("66").Capturado Then
								'
								If .Item("66").Cap1 <> 0 Then
									' A captured value takes the first nonzero of Cap1, Cap2 and
									' Cap3. For example, Cap1 = 0 and Cap2 = 120 give 120.
									.Item("66").Total = .Item("66").Cap1
								ElseIf .Item("66").Cap2 <> 0 Then
									.Item("66").Total = .Item("66").Cap2
								ElseIf .Item("66").Cap3 <> 0 Then
									.Item("66").Total = .Item("66").Cap3
								Else
									' Reached only when all three captures are zero, so Total ends
									' up zero.
									.Item("66").Total = .Item("66").Cap1
								End If
								'
							Else
								'
								If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
									' IsBimestreFin is tested first, so a period flagged as both
									' end and start is charged the remaining difference, not the
									' full amount.
									If mPERIODO.IsBimestreFin Then
										' For example, with a policy of 500 and 300 already
										' accumulated, 200 is charged.
										.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
									Else
										If mPERIODO.IsBimestreInicio Then
											' At the start of a bimester the full policy is
											' charged and the previous accumulation is ignored.
											.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
										Else
											' A period in the middle of the bimester gets the same
											' remaining difference as the end period.
											.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
										End If
									End If
								Else
									.Item("66").Total = 0
								End If
							End If
						End If
						'
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
		End Try
	End Function
	'
	Public Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("67A").Total = .Item("67A").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
		End Try
	End Function
	'
	Public Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("67B").Total = .Item("67B").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
		End Try
	End Function
	'
	Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("69").Total = .Item("69").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
		End Try
	End Function
	'
	Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("73").Total = .Item("73").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
		End Try
	End Function
	'
	Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("85").Total = .Item("85").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
		End Try
	End Function
	'
	Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				.Item("86").Total = .Item("86").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
		End Try
	End Function
	'
	Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		'
		Try
			With mCONCEPTOS
				With mTRABAJADOR
					' Inside the innermost With, .SecuenciaActual and .Clave resolve to the
					' period, so the lookup is keyed by the trimmed worker key plus the period's
					' sequence and key. The fetched amount is stored in Cap1 and then copied to
					' Total.
					With mPERIODO
						' Obtiene el valor actual de la propiedad 
						mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
						' Asigna el valor actual a la propiedad
						mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
					End With
				End With
			End With
			'
			Dim mSobreGiro As Double
			'
		Catch ex As Exception
			MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
		End Try
		'
	End Function
	'
	Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				' Rounding applies only to cash payments. The comparison trims and upper-cases the
				' payment type, so "efectivo " also matches.
				If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
					' Math.Round with zero digits uses the .NET default banker's rounding, so an
					' exact .5 goes to the even integer (for example, 1234.50 becomes 1234).
					Dim mTOTA1 As Double = Math.Round(.Item("TOTA").Total, 0)
					' The remainder is taken from the unrounded net, so it must be computed before
					' TOTA is overwritten two lines later. For example, 1234.56 rounds to 1235 and
					' leaves -0.44, while 1234.30 rounds to 1234 and leaves 0.30.
					Dim mREDO As Double = .Item("TOTA").Total - mTOTA1
					' Rounding to cents removes floating-point residue left by the subtraction.
					mREDO = Math.Round(mREDO, 2)
					.Item("REDO").Total = mREDO
					.Item("TOTA").Total = mTOTA1
					' The remainder is added to deductions so that the deductions stay consistent
					' with the rounded net. A negative remainder lowers deductions, and a positive
					' one raises them.
					.Item("DEDU").Total += .Item("REDO").Total
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
		End Try
		'
	End Function
	'
	Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mPERIODO
					With mCONCEPTOS
						' Aguinaldo days come only from a captured value; without one, Total is
						' left untouched.
						If .Item("DAGU").Capturado Then
							.Item("DAGU").Total = .Item("DAGU").Cap1
						End If
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
		End Try
	End Function
	'
	Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mPERIODO
					With mCONCEPTOS
						' PTU days follow the same rule as aguinaldo days: captured value or no
						' change.
						If .Item("DPTU").Capturado Then
							.Item("DPTU").Total = .Item("DPTU").Cap1
						End If
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
		End Try
	End Function
	'
	Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
						Dim mDIASFALTAS As Integer = 0
						' A captured value always wins. Otherwise, days are counted from the
						' absences table, and only when PagoVigencia is exactly "NO"; for any
						' other value Total is left unchanged.
						If mCONCEPTOS.Item("DIASF").Capturado Then
							mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
						Else
							If gPARAMS02.PagoVigencia = "NO" Then
								'
								Dim mSql As String
								Dim mDT() As DataRow
								'
								'Revisión de baja reciente
								Dim mdtFechaInicial As Date
								Dim mdtFechaFinal As Date
								'
								If gPARAMS02.TipoCorteAusentismo = "A" Then
Establecerfechaajustada:
									mdtFechaInicial = .FechaCorteInicial
									mdtFechaFinal = .FechaCorteFinal
								Else
									mdtFechaInicial = .FechaInicial
									mdtFechaFinal = .FechaFinal
								End If
								' If the worker's last movement falls inside the range (both ends
								' inclusive), counting starts at that date. For example, with a
								' range from day 1 to day 15 and a movement on day 10, only days
								' 10 to 15 are counted.
								If mTRABAJADOR.FechaUltimoMov >= mdtFechaInicial And mTRABAJADOR.FechaUltimoMov <= mdtFechaFinal Then
									mdtFechaInicial = mTRABAJADOR.FechaUltimoMov
								End If
								'
								mSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mdtFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mdtFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
								mDT = gdtFALTAS.Select(mSql)
								mDIASFALTAS = mDT.Length
								'
								If Mid(.Categoria, 1, 1) = "S" And mDIASFALTAS > 6 Then
									mDIASFALTAS = 6
								End If
								'
								mCONCEPTOS.Item("DIASF").Cap1 = mDIASFALTAS
								mCONCEPTOS.Item("DIASF").Total = mDIASFALTAS
								'
							End If
						End If
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
		End Try
	End Function
	'
	Public Overridable Function c_DIASU_DiasPermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
						Dim mDIASPERMISOSINSUELDO As Integer = 0
						' Same flow as unjustified absences, but the count uses tipo 'U' rows and
						' applies no category cap.
						If mCONCEPTOS.Item("DIASU").Capturado Then
							mCONCEPTOS.Item("DIASU").Total = mCONCEPTOS.Item("DIASU").Cap1
						Else
							If gPARAMS02.PagoVigencia = "NO" Then
								'
								Dim mSql As String
								Dim mDT() As DataRow
								'
								'Revisión de baja reciente
								Dim mdtFechaInicial As Date
								Dim mdtFechaFinal As Date
								'
								If gPARAMS02.TipoCorteAusentismo = "A" Then
Establecerfechaajustada:
									mdtFechaInicial = .FechaCorteInicial
									mdtFechaFinal = .FechaCorteFinal
								Else
									mdtFechaInicial = .FechaInicial
									mdtFechaFinal = .FechaFinal
								End If
								' The last-movement adjustment moves only the start date forward;
								' the end of the range is never changed.
								If mTRABAJADOR.FechaUltimoMov >= mdtFechaInicial And mTRABAJADOR.FechaUltimoMov <= mdtFechaFinal Then
									mdtFechaInicial = mTRABAJADOR.FechaUltimoMov
								End If
								'
								mSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mdtFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mdtFechaFinal, "dd/MM/yyyy") & "') and (tipo ='U')"
								mDT = gdtFALTAS.Select(mSql)
								mDIASPERMISOSINSUELDO = mDT.Length
								'
								mCONCEPTOS.Item("DIASU").Cap1 = mDIASPERMISOSINSUELDO
								mCONCEPTOS.Item("DIASU").Total = mDIASPERMISOSINSUELDO
								'
							End If
						End If
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASU_DiasPermisoSinGoceApoyo : " & ex.Message)
		End Try
	End Function
	'
	Public Overridable Function c_DIASZ_DiasPermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
						Dim mDIASPERMISOGOCE As Integer = 0
						If mCONCEPTOS.Item("DIASZ").Capturado Then
							mCONCEPTOS.Item("DIASZ").Total = mCONCEPTOS.Item("DIASZ").Cap1
						Else
							' The period dates come from the same absence cutoff setting as the
							' other absence counts.
							If gPARAMS02.PagoVigencia = "NO" Then
								'
								Dim mSql As String
								Dim mDT() As DataRow
								'
								'Revisión de baja reciente
								Dim mdtFechaInicial As Date
								Dim mdtFechaFinal As Date
								'
								If gPARAMS02.TipoCorteAusentismo = "A" Then
Establecerfechaajustada:
									mdtFechaInicial = .FechaCorteInicial
									mdtFechaFinal = .FechaCorteFinal
								Else
									mdtFechaInicial = .FechaInicial
									mdtFechaFinal = .FechaFinal
								End If
								If mTRABAJADOR.FechaUltimoMov >= mdtFechaInicial And mTRABAJADOR.FechaUltimoMov <= mdtFechaFinal Then
									mdtFechaInicial = mTRABAJADOR.FechaUltimoMov
								End If
								'
								mSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mdtFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mdtFechaFinal, "dd/MM/yyyy") & "') and (tipo ='Z')"
								' Unlike the other absence counts, these days are read from the
								' absenteeism table rather than the absences table, with tipo 'Z'.
								mDT = gdtAUSENTISMOSc.Select(mSql)
								mDIASPERMISOGOCE = mDT.Length
								'
								mCONCEPTOS.Item("DIASZ").Cap1 = mDIASPERMISOGOCE
								mCONCEPTOS.Item("DIASZ").Total = mDIASPERMISOGOCE
								'
							End If
						End If
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASZ_DiasPermisoConGoceContingencia : " & ex.Message)
		End Try
	End Function
	'
	Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
						Dim mPERMISO_PATERNIDAD As Integer = 0
						' Paternity days skip the PagoVigencia check, so when nothing is captured
						' they are recounted whatever that parameter holds.
						If mCONCEPTOS.Item("DPXP").Capturado Then
							mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
						Else
							'
							Dim mSql As String
							Dim mDT() As DataRow
							'
							'Revisión de baja reciente
							Dim mdtFechaInicial As Date
							Dim mdtFechaFinal As Date
							'
							If gPARAMS02.TipoCorteAusentismo = "A" Then
Establecerfechaajustada:
								mdtFechaInicial = .FechaCorteInicial
								mdtFechaFinal = .FechaCorteFinal
							Else
								mdtFechaInicial = .FechaInicial
								mdtFechaFinal = .FechaFinal
							End If
							If mTRABAJADOR.FechaUltimoMov >= mdtFechaInicial And mTRABAJADOR.FechaUltimoMov <= mdtFechaFinal Then
								mdtFechaInicial = mTRABAJADOR.FechaUltimoMov
							End If
							'
							mSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mdtFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mdtFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
							mDT = gdtAUSENTISMOSc.Select(mSql)
							mPERMISO_PATERNIDAD = mDT.Length
							'
							mCONCEPTOS.Item("DPXP").Cap1 = mPERMISO_PATERNIDAD
							mCONCEPTOS.Item("DPXP").Total = mPERMISO_PATERNIDAD
							'
						End If
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
		End Try
	End Function
	'
	Public Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
						Dim mDIASFALTAS As Integer = 0
						If mCONCEPTOS.Item("DIASJ").Capturado Then
							mCONCEPTOS.Item("DIASJ").Total = mCONCEPTOS.Item("DIASJ").Cap1
						Else
							' Justified absences mirror the unjustified ones, including the cap of
							' 6 days for categories starting with "S", but count tipo 'J' rows.
							If gPARAMS02.PagoVigencia = "NO" Then
								'
								Dim mSql As String
								Dim mDT() As DataRow
								'
								'Revisión de baja reciente
								Dim mdtFechaInicial As Date
								Dim mdtFechaFinal As Date
								'
								If gPARAMS02.TipoCorteAusentismo = "A" Then
Establecerfechaajustada:
									mdtFechaInicial = .FechaCorteInicial
									mdtFechaFinal = .FechaCorteFinal
								Else
									mdtFechaInicial = .FechaInicial
									mdtFechaFinal = .FechaFinal
								End If
								If mTRABAJADOR.FechaUltimoMov >= mdtFechaInicial And mTRABAJADOR.FechaUltimoMov <= mdtFechaFinal Then
									mdtFechaInicial = mTRABAJADOR.FechaUltimoMov
								End If
								'
								mSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mdtFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mdtFechaFinal, "dd/MM/yyyy") & "') and (tipo ='J')"
								mDT = gdtFALTAS.Select(mSql)
								mDIASFALTAS = mDT.Length
								'
								If Mid(.Categoria, 1, 1) = "S" And mDIASFALTAS > 6 Then
									mDIASFALTAS = 6
								End If
								'
								mCONCEPTOS.Item("DIASJ").Cap1 = mDIASFALTAS
								mCONCEPTOS.Item("DIASJ").Total = mDIASFALTAS
								'
							End If
						End If
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
		End Try
	End Function
	'
	Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
						Dim mDIAS_INCAPACIDAD As Integer = 0
						Dim mDIAS_INCAPACIDAD_EC As Integer = 0
						If mCONCEPTOS.Item("DINCAP").Capturado Then
							mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
						Else
							If gPARAMS02.PagoVigencia = "NO" Then
								'
								Dim mSql As String
								Dim mDT() As DataRow
								'
								'Revisión de baja reciente
								Dim mdtFechaInicial As Date
								Dim mdtFechaFinal As Date
								'
								If gPARAMS02.TipoCorteIncapacidades = "A" Then
Establecerfechaajustada:
									mdtFechaInicial = .FechaCorteInicial
									mdtFechaFinal = .FechaCorteFinal
								Else
									mdtFechaInicial = .FechaInicial
									mdtFechaFinal = .FechaFinal
								End If
								If mTRABAJADOR.FechaUltimoMov >= mdtFechaInicial And mTRABAJADOR.FechaUltimoMov <= mdtFechaFinal Then
									mdtFechaInicial = mTRABAJADOR.FechaUltimoMov
								End If
								'
								mSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mdtFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mdtFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
								mDT = gdtINCAPACIDADES.Select(mSql)
								mDIAS_INCAPACIDAD = mDT.Length
								'
								If Mid(.Categoria.Trim, 1, 1) = "S" And mDIAS_INCAPACIDAD > 6 Then
									mDIAS_INCAPACIDAD = 6
								End If
								'
								mCONCEPTOS.Item("DINCAP").Cap1 = mDIAS_INCAPACIDAD
								mCONCEPTOS.Item("DINCAP").Total = mDIAS_INCAPACIDAD
								'
							End If
						End If
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
		End Try
	End Function
	'
	Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				With mCONCEPTOS
					With mPERIODO
						Dim mDIAS_MATERNIDAD As Integer = 0
						If mCONCEPTOS.Item("DIASM").Capturado Then
							mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
						Else
							If gPARAMS02.PagoVigencia = "NO" Then
								'
								Dim mSql As String
								Dim mDT() As DataRow
								'
								Dim mdtFechaInicial As Date
								Dim mdtFechaFinal As Date
								'
								If gPARAMS02.TipoCorteIncapacidades = "A" Then
Establecerfechaajustada:
									mdtFechaInicial = .FechaCorteInicial
									mdtFechaFinal = .FechaCorteFinal
								Else
									mdtFechaInicial = .FechaInicial
									mdtFechaFinal = .FechaFinal
								End If
								'
								If mTRABAJADOR.FechaUltimoMov >= mdtFechaInicial And mTRABAJADOR.FechaUltimoMov <= mdtFechaFinal Then
									mdtFechaInicial = mTRABAJADOR.FechaUltimoMov
								End If
								'
								mSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mdtFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mdtFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
								mDT = gdtINCAPACIDADES.Select(mSql)
								mDIAS_MATERNIDAD = mDT.Length
								'
								If Mid(.Categoria, 1, 1) = "S" And mDIAS_MATERNIDAD > 6 Then
									mDIAS_MATERNIDAD = 6
								End If
								'
								mCONCEPTOS.Item("DIASM").Cap1 = mDIAS_MATERNIDAD
								mCONCEPTOS.Item("DIASM").Total = mDIAS_MATERNIDAD
								'
							End If
						End If
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
		End Try
	End Function
End Class
