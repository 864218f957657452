' Computes day counts for payroll concepts from the global incapacity, absence and rest tables,
' one counting method per concept code, plus a method that totals six absence concepts. Each
' counting method first checks whether the concept was captured by hand; if so, Total copies Cap1.
' Otherwise, and only when gPARAMS02.PagoVigencia is "NO", it picks a date window, counts matching
' rows with DataTable.Select and writes the count back to the concept. The methods share no state
' except the concept collection and the global tables and parameters. c_DAUS_DiasDeAusentismos
' reads other concepts' results, so it must run after they are filled.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CONSTANTES

Partial Public Class CLS_JALDETRO
	Implements I_FORMULARIO
	
	
	''' <summary>
	''' Counts incapacity rows with classification 'E' for the worker inside the pay window. The
	''' result goes into the DINCAP concept, not into the return value; the function returns
	''' Nothing.
	''' </summary>
	Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'DESCRIPCION:
        '(El Dia enero 11 de 2014 se cambia la formula para limitar a un maximo de 6 dias de incapacidad generados, en el caso de la Prima Dominical)
        '(El Dia enero 17 de 2012 SE CAMBIA LA FORMULA PARA QUE CUENTE TAMBIEN LAS INCAPACIDADES DE MAS DE UN MES)
		
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim nDIASINCAP, nTotal As Integer
		Dim mFIni As Date
		Dim mFFin As Date
		
		Dim AdoTmpIncap As DataRow()
		
		Dim mCadAux As String
		
		Dim mTRABAJADORc As CLS_TRABAJADORc
		Dim mPERIODOc As CLS_PERIODO
		
		Try
			'///////////////////////////////// Inicializando variables
			
			mTRABAJADORc = mTRABAJADOR
			cCONCEPTOS = mCONCEPTOS
			mPERIODOc = mPERIODO
			
			nDIASINCAP = 0
			nTotal = 0
			
			'///////////////////////////////// Calculando INCAPACIDADES
			With cCONCEPTOS
				' A captured concept keeps the user's figure: Total takes Cap1, and no table
				' lookup happens.
				If .Item("DINCAP").Capturado Then 
					.Item("DINCAP").Total = cCONCEPTOS.Item("DINCAP").Cap1
					
				Else
					
					' With any PagoVigencia value other than "NO", an uncaptured concept is left
					' untouched, so Total keeps whatever value it already had.
					If gPARAMS02.PagoVigencia = "NO" Then
						' An "A" setting selects the period's cut-off dates; any other value
						' selects its regular start and end dates. The incapacity methods read
						' TipoCorteIncapacidades, while the absence methods below read
						' TipoCorteAusentismo.
						If gPARAMS02.TipoCorteIncapacidades = "A" Then
							mFIni = mPERIODOc.FechaCorteInicial
							mFFin = mPERIODOc.FechaCorteFinal
						Else
							mFIni = mPERIODOc.FechaInicial
							mFFin = mPERIODOc.FechaFinal
						End If
						
						' If the worker's last movement date falls inside the window, counting
						' starts there. Example: window 01/03–15/03 with last movement on 10/03
						' gives 10/03–15/03. A last movement date outside the window leaves the
						' window unchanged.
						If mTRABAJADORc.FechaUltimoMov >= mFIni And mTRABAJADORc.FechaUltimoMov <= mFFin Then
							mFIni = mTRABAJADORc.FechaUltimoMov
						End If
						
						' Both date bounds are inclusive. Tipo 'I' marks incapacity rows, and the
						' classification letter is the only difference between the three
						' incapacity methods.
						mCadAux = "(CLAVE_TRABAJADOR='" & mTRABAJADORc.Clave.Trim & "') and (FECHA>='" & Format(mFIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
						
						AdoTmpIncap = gdtINCAPACIDADES.Select(mCadAux)
						
						' Each matching row counts as one day. No matches gives 0, which is still
						' written to the concept below.
						nDIASINCAP = AdoTmpIncap.Length
						
						' For categories whose first letter is "S", the count is capped at 6.
						' Example: 8 matching rows with category "SEM" give 6, while the same 8
						' rows with category "QNA" stay 8. An empty category yields "" from Mid,
						' so no cap applies.
						If Mid(mPERIODOc.Categoria.Trim, 1, 1) = "S" And nDIASINCAP > 6 Then
							nDIASINCAP = 6
						End If
						' Writing Cap1 as well as Total lets c_DAUS_DiasDeAusentismos and other
						' readers of Cap1 see the computed count.
						.Item("DINCAP").Cap1 = nDIASINCAP
						.Item("DINCAP").Total = nDIASINCAP
						
					End If
				End If
			End With
			
		Catch ex As Exception
			' Any failure, such as a missing concept key or a bad filter, is only shown in a
			' message box. Nothing is rethrown, and the concept may be left half written.
			MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Same flow as c_DINCAP_DiasIncapacidadEG, but it counts incapacity rows with classification
	''' 'M' into the DIASM concept.
	''' </summary>
	Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAjADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim nDIASINCAP, nTotal As Integer
		Dim mFIni As Date
		Dim mFFin As Date
		
		Dim AdoTmpIncap As DataRow()
		
		Dim mCadAux As String
		
		Dim mTRABAJADORc As CLS_TRABAjADORc
		Dim mPERIODOc As CLS_PERIODO
		
		Try
			'///////////////////////////////// Inicializando variables
			
			
			mTRABAJADORc = mTRABAJADOR
			cCONCEPTOS = mCONCEPTOS
			mPERIODOc = mPERIODO
			
			nDIASINCAP = 0
			
			'///////////////////////////////// Calculando INCAPACIDADES
			With cCONCEPTOS
				If .Item("DIASM").Capturado Then 
					.Item("DIASM").Total = cCONCEPTOS.Item("DIASM").Cap1
					
				Else
					
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteIncapacidades = "A" Then
							mFIni = mPERIODOc.FechaCorteInicial
							mFFin = mPERIODOc.FechaCorteFinal
						Else
							mFIni = mPERIODOc.FechaInicial
							mFFin = mPERIODOc.FechaFinal
						End If
						If mTRABAJADORc.FechaUltimoMov >= mFIni And mTRABAJADORc.FechaUltimoMov <= mFFin Then
							mFIni = mTRABAJADORc.FechaUltimoMov
						End If
						
						mCadAux = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
						
						AdoTmpIncap = gdtINCAPACIDADES.Select(mCadAux)
						
						nDIASINCAP = AdoTmpIncap.Length
						
						' Unlike the DINCAP version, Categoria is not trimmed here, so a leading
						' space in the category means the 6-day cap does not apply.
						If Mid(mPERIODOc.Categoria, 1, 1) = "S" And nDIASINCAP > 6 Then
							nDIASINCAP = 6
						End If
						.Item("DIASM").Cap1 = nDIASINCAP
						.Item("DIASM").Total = nDIASINCAP
						
					End If
				End If
			End With
			
		Catch ex As Exception
			MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Same flow as the maternity method, counting incapacity rows with classification 'T' into the
	''' DIAST concept, with the untrimmed-category cap.
	''' </summary>
	Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAjADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim nDIASINCAP, nTotal As Integer
		Dim mFIni As Date
		Dim mFFin As Date
		
		Dim AdoTmpIncap As DataRow()
		
		Dim mCadAux As String
		
		Dim mTRABAJADORc As CLS_TRABAjADORc
		Dim mPERIODOc As CLS_PERIODO
		
		Try
			'///////////////////////////////// Inicializando variables
			
			mTRABAJADORc = mTRABAJADOR
			cCONCEPTOS = mCONCEPTOS
			mPERIODOc = mPERIODO
			
			nDIASINCAP = 0
			
			'///////////////////////////////// Calculando INCAPACIDADES
			With cCONCEPTOS
				If .Item("DIAST").Capturado Then 
					.Item("DIAST").Total = cCONCEPTOS.Item("DIAST").Cap1
					
				Else
					
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteIncapacidades = "A" Then
							mFIni = mPERIODOc.FechaCorteInicial
							mFFin = mPERIODOc.FechaCorteFinal
						Else
							mFIni = mPERIODOc.FechaInicial
							mFFin = mPERIODOc.FechaFinal
						End If
						If mTRABAJADORc.FechaUltimoMov >= mFIni And mTRABAJADORc.FechaUltimoMov <= mFFin Then
							mFIni = mTRABAJADORc.FechaUltimoMov
						End If
						
						mCadAux = "(CLAVE_TRABAJADOR='" & mTRABAJADORc.Clave.Trim & "') and (FECHA>='" & Format(mFIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
						
						AdoTmpIncap = gdtINCAPACIDADES.Select(mCadAux)
						
						nDIASINCAP = AdoTmpIncap.Length
						
						If Mid(mPERIODOc.Categoria, 1, 1) = "S" And nDIASINCAP > 6 Then
							nDIASINCAP = 6
						End If
						.Item("DIAST").Cap1 = nDIASINCAP
						.Item("DIAST").Total = nDIASINCAP
						
					End If
				End If
			End With
			
		Catch ex As Exception
			MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Counts absence rows of tipo 'O' from gdtFALTAS into DIASO. The window comes from
	''' TipoCorteAusentismo rather than the incapacity setting, and the same 6-day cap for "S"
	''' categories applies.
	''' </summary>
	Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAjADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim nDIASINCAP, nTotal As Integer
		Dim mFIni As Date
		Dim mFFin As Date
		
		Dim AdoTmpIncap As DataRow()
		
		Dim mCadAux As String
		
		Dim mTRABAJADORc As CLS_TRABAjADORc
		Dim mPERIODOc As CLS_PERIODO
		
		Try
			'///////////////////////////////// Inicializando variables
			
			mTRABAJADORc = mTRABAJADOR
			cCONCEPTOS = mCONCEPTOS
			mPERIODOc = mPERIODO
			
			nDIASINCAP = 0
			
			With cCONCEPTOS
				If .Item("DIASO").Capturado Then 
					.Item("DIASO").Total = cCONCEPTOS.Item("DIASO").Cap1
					
				Else
					
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							mFIni = mPERIODOc.FechaCorteInicial
							mFFin = mPERIODOc.FechaCorteFinal
						Else
							mFIni = mPERIODOc.FechaInicial
							mFFin = mPERIODOc.FechaFinal
						End If
						If mTRABAJADORc.FechaUltimoMov >= mFIni And mTRABAJADORc.FechaUltimoMov <= mFFin Then
							mFIni = mTRABAJADORc.FechaUltimoMov
						End If
						
						' gdtFALTAS names its worker-key and date columns cve146 and fha194, so
						' this filter cannot be shared with the incapacity filters.
						mCadAux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='O')"
						
						AdoTmpIncap = gdtFALTAS.Select(mCadAux)
						
						nDIASINCAP = AdoTmpIncap.Length
						
						If Mid(mPERIODOc.Categoria, 1, 1) = "S" And nDIASINCAP > 6 Then
							nDIASINCAP = 6
						End If
						
						.Item("DIASO").Cap1 = nDIASINCAP
						.Item("DIASO").Total = nDIASINCAP
					End If
				End If
			End With
			
		Catch ex As Exception
			MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Same flow as c_DIASO_DiasPermisoSolidario against gdtFALTAS, but with tipo 'P', storing the
	''' count in DIASP.
	''' </summary>
	Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAjADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim nDIASINCAP, nTotal As Integer
		Dim mFIni As Date
		Dim mFFin As Date
		
		Dim AdoTmpIncap As DataRow()
		
		Dim mCadAux As String
		
		Dim mTRABAJADORc As CLS_TRABAjADORc
		Dim mPERIODOc As CLS_PERIODO
		
		Try
			'///////////////////////////////// Inicializando variables
			
			
			mTRABAJADORc = mTRABAJADOR
			cCONCEPTOS = mCONCEPTOS
			mPERIODOc = mPERIODO
			
			nDIASINCAP = 0
			
			With cCONCEPTOS
				If .Item("DIASP").Capturado Then 
					.Item("DIASP").Total = cCONCEPTOS.Item("DIASP").Cap1
					
				Else
					
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							mFIni = mPERIODOc.FechaCorteInicial
							mFFin = mPERIODOc.FechaCorteFinal
						Else
							mFIni = mPERIODOc.FechaInicial
							mFFin = mPERIODOc.FechaFinal
						End If
						If mTRABAJADORc.FechaUltimoMov >= mFIni And mTRABAJADORc.FechaUltimoMov <= mFFin Then
							mFIni = mTRABAJADORc.FechaUltimoMov
						End If
						
						mCadAux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='P')"
						
						AdoTmpIncap = gdtFALTAS.Select(mCadAux)
						
						nDIASINCAP = AdoTmpIncap.Length
						
						If Mid(mPERIODOc.Categoria, 1, 1) = "S" And nDIASINCAP > 6 Then
							nDIASINCAP = 6
						End If
						.Item("DIASP").Cap1 = nDIASINCAP
						.Item("DIASP").Total = nDIASINCAP
					End If
				End If
			End With
			
		Catch ex As Exception
			MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Same flow against gdtFALTAS with tipo 'R'. The count of matching rows is stored in DIASR's
	''' Cap1 and Total, capped at 6 for "S" categories.
	''' </summary>
	Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAjADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim nDIASINCAP, nTotal As Integer
		Dim mFIni As Date
		Dim mFFin As Date
		
		Dim AdoTmpIncap As DataRow()
		
		Dim mCadAux As String
		
		Dim mTRABAJADORc As CLS_TRABAjADORc
		Dim mPERIODOc As CLS_PERIODO
		
		Try
			'///////////////////////////////// Inicializando variables
			
			mTRABAJADORc = mTRABAJADOR
			cCONCEPTOS = mCONCEPTOS
			mPERIODOc = mPERIODO
			
			nDIASINCAP = 0
			
			With cCONCEPTOS
				If .Item("DIASR").Capturado Then 
					.Item("DIASR").Total = cCONCEPTOS.Item("DIASR").Cap1
					
				Else
					
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							mFIni = mPERIODOc.FechaCorteInicial
							mFFin = mPERIODOc.FechaCorteFinal
						Else
							mFIni = mPERIODOc.FechaInicial
							mFFin = mPERIODOc.FechaFinal
						End If
						If mTRABAJADORc.FechaUltimoMov >= mFIni And mTRABAJADORc.FechaUltimoMov <= mFFin Then
							mFIni = mTRABAJADORc.FechaUltimoMov
						End If
						
						mCadAux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='R')"
						
						AdoTmpIncap = gdtFALTAS.Select(mCadAux)
						
						nDIASINCAP = AdoTmpIncap.Length
						
						If Mid(mPERIODOc.Categoria, 1, 1) = "S" And nDIASINCAP > 6 Then
							nDIASINCAP = 6
						End If
						.Item("DIASR").Cap1 = nDIASINCAP
						.Item("DIASR").Total = nDIASINCAP
						
					End If
				End If
			End With
			
		Catch ex As Exception
			MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Same flow against gdtFALTAS with tipo 'S', storing the capped count in DIASS.
	''' </summary>
	Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAjADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim nDIASINCAP, nTotal As Integer
		Dim mFIni As Date
		Dim mFFin As Date
		
		Dim AdoTmpIncap As DataRow()
		
		Dim mCadAux As String
		
		Dim mTRABAJADORc As CLS_TRABAjADORc
		Dim mPERIODOc As CLS_PERIODO
		
		Try
			'///////////////////////////////// Inicializando variables
			
			mTRABAJADORc = mTRABAJADOR
			cCONCEPTOS = mCONCEPTOS
			mPERIODOc = mPERIODO
			
			nDIASINCAP = 0
			
			With cCONCEPTOS
				If .Item("DIASS").Capturado Then 
					.Item("DIASS").Total = cCONCEPTOS.Item("DIASS").Cap1
					
				Else
					
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							mFIni = mPERIODOc.FechaCorteInicial
							mFFin = mPERIODOc.FechaCorteFinal
						Else
							mFIni = mPERIODOc.FechaInicial
							mFFin = mPERIODOc.FechaFinal
						End If
						
						If mTRABAJADORc.FechaUltimoMov >= mFIni And mTRABAJADORc.FechaUltimoMov <= mFFin Then
							mFIni = mTRABAJADORc.FechaUltimoMov
						End If
						
						mCadAux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='S')"
						
						AdoTmpIncap = gdtFALTAS.Select(mCadAux)
						
						nDIASINCAP = AdoTmpIncap.Length
						
						If Mid(mPERIODOc.Categoria, 1, 1) = "S" And nDIASINCAP > 6 Then
							nDIASINCAP = 6
						End If
						.Item("DIASS").Cap1 = nDIASINCAP
						.Item("DIASS").Total = nDIASINCAP
						
					End If
				End If
			End With
			
		Catch ex As Exception
			MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Sums the Cap1 and Total of DIASF, DIASO, DIASP, DIASR, DIASS and DIASJ into DAUS. There is
	''' no Capturado check, so any captured DAUS value is overwritten when PagoVigencia is "NO". The
	''' six source concepts must already be computed, or stale values are summed.
	''' </summary>
	Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAjADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim nDIASINCAP, nTotal As Integer
		Dim mFIni As Date
		Dim mFFin As Date
		
		Dim AdoTmpIncap As DataRow()
		
		Dim mCadAux As String
		
		Dim mTRABAJADORc As CLS_TRABAjADORc
		Dim mPeriodoc As CLS_PERIODO
		
		Try
			'///////////////////////////////// Inicializando variables
			
			mTRABAJADORc = mTRABAJADOR
			cCONCEPTOS = mCONCEPTOS
			mPeriodoc = mPERIODO
			
			nDIASINCAP = 0
			
			' The sums are produced only when PagoVigencia is "NO"; otherwise DAUS is left as it
			' was.
			If gPARAMS02.PagoVigencia = "NO" Then
				If gPARAMS02.TipoCorteAusentismo = "A" Then
					mFIni = mPeriodoc.FechaCorteInicial
					mFFin = mPeriodoc.FechaCorteFinal
				Else
					mFIni = mPeriodoc.FechaInicial
					mFFin = mPeriodoc.FechaFinal
				End If
				
				If mTRABAJADORc.FechaUltimoMov >= mFIni And mTRABAJADORc.FechaUltimoMov <= mFFin Then
					mFIni = mTRABAJADORc.FechaUltimoMov
				End If
				
				With cCONCEPTOS
					
					'Faltas
					.Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1 + .Item("DIASJ").Cap1
					' Total sums the components' Totals, which may differ from their Cap1 when a
					' component was captured. Example: DIASF 2, DIASO 1, DIASP 0, DIASR 3, DIASS 0
					' and DIASJ 1 give a DAUS Total of 7.
					.Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total
				End With
				
			End If
			
		Catch ex As Exception
			MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Counts rows of tipo 'C' in gdtAUSENTISMOSc over the absence window into DIASC. Unlike the
	''' gdtFALTAS methods, there is no 6-day cap, and Cap1 is not written.
	''' </summary>
	Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAjADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim nDIASINCAP, nTotal As Integer
		Dim mFIni As Date
		Dim mFFin As Date
		
		Dim AdoTmpIncap As DataRow()
		
		Dim mCadAux As String
		
		Dim mTRABAJADORc As CLS_TRABAjADORc
		Dim mPERIODOc As CLS_PERIODO
		
		Try
			'///////////////////////////////// Inicializando variables
			
			mTRABAJADORc = mTRABAJADOR
			cCONCEPTOS = mCONCEPTOS
			mPERIODOc = mPERIODO
			
			nDIASINCAP = 0
			
			With cCONCEPTOS
				If .Item("DIASC").Capturado Then 
					.Item("DIASC").Total = cCONCEPTOS.Item("DIASC").Cap1
					
				Else
					
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							mFIni = mPeriodoc.FechaCorteInicial
							mFFin = mPeriodoc.FechaCorteFinal
						Else
							mFIni = mPeriodoc.FechaInicial
							mFFin = mPeriodoc.FechaFinal
						End If
						If mTRABAJADORc.FechaUltimoMov >= mFIni And mTRABAJADORc.FechaUltimoMov <= mFFin Then
							mFIni = mTRABAJADORc.FechaUltimoMov
						End If
						
						mCadAux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='C')"
						
						AdoTmpIncap = gdtAUSENTISMOSc.Select(mCadAux)
						
						nDIASINCAP = AdoTmpIncap.Length
						
						' Only Total receives the count, so Cap1 keeps its previous value and
						' c_DAUS_DiasDeAusentismos does not read this concept.
						.Item("DIASC").Total = nDIASINCAP
					End If
				End If
			End With
			
		Catch ex As Exception
			MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Counts rows of tipo 'D' in gdtAUSENTISMOSc over the absence window into DDESC's Total only,
	''' with no cap.
	''' </summary>
	Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAjADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim nDIASINCAP, nTotal As Integer
		Dim mFIni As Date
		Dim mFFin As Date
		
		Dim AdoTmpIncap As DataRow()
		
		Dim mCadAux As String
		
		Dim mTRABAJADORc As CLS_TRABAjADORc
		Dim mPERIODOc As CLS_PERIODO
		
		Try
			'///////////////////////////////// Inicializando variables
			
			mTRABAJADORc = mTRABAJADOR
			cCONCEPTOS = mCONCEPTOS
			mPERIODOc = mPERIODO
			
			nDIASINCAP = 0
			
			With cCONCEPTOS
				If .Item("DDESC").Capturado Then 
					.Item("DDESC").Total = cCONCEPTOS.Item("DDESC").Cap1
					
				Else
					
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							mFIni = mPERIODOc.FechaCorteInicial
							mFFin = mPERIODOc.FechaCorteFinal
						Else
							mFIni = mPERIODOc.FechaInicial
							mFFin = mPERIODOc.FechaFinal
						End If
						If mTRABAJADORc.FechaUltimoMov >= mFIni And mTRABAJADORc.FechaUltimoMov <= mFFin Then
							mFIni = mTRABAJADORc.FechaUltimoMov
						End If
						
						mCadAux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='D')"
						
						AdoTmpIncap = gdtAUSENTISMOSc.Select(mCadAux)
						
						nDIASINCAP = AdoTmpIncap.Length
						
						.Item("DDESC").Total = nDIASINCAP
					End If
				End If
			End With
			
		Catch ex As Exception
			MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Writes the worker's rows in gdtDESCANSOSANTI into DIASX's Total, unless DIASX was captured
	''' or PagoVigencia is not "NO".
	''' </summary>
	Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAjADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
		
		Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim nDIASINCAP, nTotal As Integer
		Dim mFIni As Date
		Dim mFFin As Date
		
		Dim AdoTmpIncap As DataRow()
		
		Dim mCadAux As String
		
		Dim mTRABAJADORc As CLS_TRABAjADORc
		Dim mPERIODOc As CLS_PERIODO
		
		Try
			'///////////////////////////////// Inicializando variables
			
			mTRABAJADORc = mTRABAJADOR
			cCONCEPTOS = mCONCEPTOS
			mPERIODOc = mPERIODO
			
			nDIASINCAP = 0
			
			With cCONCEPTOS
				If .Item("DIASX").Capturado Then 
					.Item("DIASX").Total = cCONCEPTOS.Item("DIASX").Cap1
					
				Else
					
					If gPARAMS02.PagoVigencia = "NO" Then
						If gPARAMS02.TipoCorteAusentismo = "A" Then
							mFIni = mPERIODOc.FechaCorteInicial
							mFFin = mPERIODOc.FechaCorteFinal
						Else
							mFIni = mPERIODOc.FechaInicial
							mFFin = mPERIODOc.FechaFinal
						End If
						If mTRABAJADORc.FechaUltimoMov >= mFIni And mTRABAJADORc.FechaUltimoMov <= mFFin Then
							mFIni = mTRABAJADORc.FechaUltimoMov
						End If
						
						' The filter has no date condition, so every row for the worker with
						' CLAVE_AUSENTISMO 'X' is counted, whatever window was computed above.
						mCadAux = "(CLAVE_TRABAJADOR='" & mTRABAJADORc.Clave.Trim & "') and (CLAVE_AUSENTISMO ='X')"
						
						AdoTmpIncap = gdtDESCANSOSANTI.Select(mCadAux)
						
						nDIASINCAP = AdoTmpIncap.Length
						
						' No cap is applied here, and Cap1 is not written.
						.Item("DIASX").Total = nDIASINCAP
						
					End If
				End If
			End With
			
		Catch ex As Exception
			MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
		End Try
		
	End Function
	
End Class
