' Computes payroll concepts for one worker and period by rewriting entries of the shared concept
' collection, each keyed by a code string, rather than by returning values. Each function first
' checks whether the concept was captured by hand, taking its total from Cap1, Cap2 or Cap3.
' Otherwise it derives the total from other concepts, balances, global parameters or worker keys
' such as company, department and position. Several functions add into running accumulators (PGR1,
' EXEN) or overwrite sibling concepts (40B, 53E, 13, 44, 44A, 28), so calling one twice adds its
' amount twice and the concepts each one reads must already be final. Every function catches any
' exception and shows it in a message box naming the function, leaving the concepts as far as they
' were updated.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.NOMINA
Imports Evrera.Datos.Manager

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_SELMERO
	Implements I_FORMULARIO
	
	
    ''' <summary>
    ''' A captured 41A takes Cap2 when it is nonzero and falls back to Cap1; an uncaptured 41A keeps
    ''' whatever Total it already had, and the month-end bonuses below are added on top of that
    ''' value.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			
			With mCONCEPTOS
				'SE AGREGA PAGO POR "FIESTAS"
				If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
				End If
				' Characters 5 to 7 of the trimmed position key select at most one fixed bonus,
				' because the three code groups do not overlap; for example, a key "ABCD610X"
				' yields "610" and adds 150, and a key shorter than five characters yields an
				' empty string and gets nothing.
				If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
					If (VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605") Or (VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615") Or (VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623") Then
						.Item("41A").Total = .Item("41A").Total + 100
					End If
					
					If (VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610") Or (VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628") Then
						.Item("41A").Total = .Item("41A").Total + 150
					End If
					
					If (VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612") Or (VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613") Or (VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616") Or (VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601") Or (VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607") Or (VB.Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608") Then
						.Item("41A").Total = .Item("41A").Total + 80
					End If
				End If
				' 53E is overwritten with the final 41A total, while PGR1 is accumulated, so PGR1
				' grows by 41A on every call.
				.Item("53E").Total = .Item("41A").Total
				'SE AGREGO PARA SUMA DE CONCEPTOS NO GRAVABLES PARA ISR
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
				' With Exento forced to zero the whole total is taxable, so Gravado always equals
				' Total for this concept.
				.Item("41A").Exento = 0
				.Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
			End With
			
		Catch ex As Exception
			MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
		End Try
	End Function
	
	' PREMIO DE ASISTENCIA PERFECTA
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Try
			With mCONCEPTOS
				' The nested single-line If means an uncaptured 41B is set from 40B's Cap1 only
				' for company 005 with branch 005; every other uncaptured worker keeps the prior
				' 41B total.
				If .Item("41B").Capturado = True Then .Item("41B").Total = .Item("41B").Cap1 Else If (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then .Item("41B").Total = .Item("40B").Cap1
				'SE AGREGO PARA SUMA DE CONCEPTOS NO GRAVABLES PARA ISR
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("41B").Total
				.Item("41B").Exento = 0
				.Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
		End Try
	End Function
	
    ''' <summary>
    ''' When 41C is captured, Cap1 is a day count multiplied by the daily salary, e.g. Cap1 2 and
    ''' SueldoDiario 300 give 600; the result is mirrored into 40B as fully taxable, and p_41B reads
    ''' 40B's Cap1, not this Total.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim RetroactivoDias As Double

		Try
			With mCONCEPTOS
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' The automatic payment of one day's salary applies only when all of these
                    ' hold: company 002, factor category "S", worker type SNA or SPA, and
                    ' department 304 or 1022.
                    If (mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022")) Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario

                        ' Any difference between DAUS and DIASO, or any nonzero DIASR, cancels the
                        ' payment; e.g. DAUS 3 and DIASO 1 give 2, so 41C and 40B become 0.
                        RetroactivoDias = .Item("DAUS").Total - .Item("DIASO").Total

                        'SI HAY RETROACTIVO DE DIAS NO DEBE DE PAGARCE.
                        If RetroactivoDias <> 0 Or .Item("DIASR").Total <> 0 Then .Item("41C").Total = 0

                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If

                'SE AGREGO PARA SUMA DE CONCEPTOS NO GRAVABLES PARA ISR
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

			End With
		Catch ex As Exception
			MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
		End Try
	End Function

    ''' <summary>
    ''' A captured 41D takes Cap1, otherwise its prior total is kept; either way the total is added
    ''' into PGR1 and treated as fully taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                'SE AGREGO PARA SUMA DE CONCEPTOS NO GRAVABLES PARA ISR
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same handling as 41D: Cap1 when captured, prior total otherwise, added into PGR1 and fully
    ''' taxable.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                'SE AGREGO PARA SUMA DE CONCEPTOS NO GRAVABLES PARA ISR
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

	''' <summary>
	''' Inside the nested With blocks the dotted members such as .ClaveDepartamento and
	''' .SueldoDiario resolve to mTRABAJADOR, the innermost With target.
	''' </summary>
	Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
		Dim DVIGG, DVAC As Double
        Dim rows() As DataRow
		Dim ValidDepto As Boolean
        Dim DNETO, DIASB As Double
		Dim DIASA As Integer
		Dim DCUOTA, DIASR, factor, YA, YB As Double
		Try
			With mPERIODO
				With mTRABAJADOR
					'/// SE OBTIENE EL SALARIO MINIMO ZONA ACTUAL
					YA = gPARAMS02.SalarioMinimoZona
	                DVAC = mCONCEPTOS.Item("DVAC").Total
	                ' In mode "F" the vacation days are dropped both from the ceiling's day count
	                ' and from the automatic day count below.
	                If MOD_CALCULO = "F" Then DVAC = 0
	                ' The ceiling reduces to YA times 1.3 per day; e.g. YA 100 and 15 counted days
	                ' give 100*30*10*0.13 = 3900, then 3900/30*15 = 1950.
	                YB = YA * 30 * 10 * 0.13
	                YB = (YB / 30) * (mCONCEPTOS.Item("DNOM").Total + DVAC + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)
	                DIASA = mPERIODO.Dias

	                'SI EL CONCEPTO ESTA CAPTURADO' 
	                If mCONCEPTOS.Item("42").Capturado = True Then
	                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
	                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
	                        DCUOTA = mCONCEPTOS.Item("42").Total
	                    Else
	                        DCUOTA = 0
	                        mCONCEPTOS.Item("42").Total = DCUOTA
	                    End If
	                    ' In mode "F" a concept not flagged IsFiniquito is wiped, including its
	                    ' captured values, and Capturado is cleared so the entry no longer counts
	                    ' as captured.
	                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
	                        DCUOTA = 0
	                        mCONCEPTOS.Item("42").Cap1 = DCUOTA
	                        mCONCEPTOS.Item("42").Cap2 = DCUOTA
	                        mCONCEPTOS.Item("42").Cap3 = DCUOTA
	                        mCONCEPTOS.Item("42").Total = DCUOTA
	                        mCONCEPTOS.Item("42").Capturado = False
	                    End If

	                    'SE AGREGO PARA SUMA DE CONCEPTOS NO GRAVABLES PARA ISR
	                    mCONCEPTOS.Item("42").Exento = DCUOTA
	                    mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
	                Else
	                    ' The department key is wrapped in commas before searching, so the
	                    ' parameter list only matches whole codes and needs leading and trailing
	                    ' commas to match its first and last entries; any hit leaves the function
	                    ' before 42, EX42 and EXEN are written.
	                    If VB.InStr(gPARAMS02.NoPagaFondoDepto, "," & .ClaveDepartamento.Trim & ",") Then
	                        Exit Function
	                    End If

	                    If VB.InStr(gPARAMS02.NoPagaFondoPuesto, "," & .ClavePuesto.Trim & ",") Then
	                        Exit Function
	                    End If
	                    DNETO = mCONCEPTOS.Item("DVIG").Total + DVAC + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
	                    DIASB = DVAC + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
	                    DIASR = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
	                    ' Counted days add vacation, DIASC, DPEND and SEPD to DVIG and subtract
	                    ' the retroactive difference DAUS minus DIASO; a negative result is
	                    ' clamped to zero so no negative contribution is produced.
	                    DVIGG = mCONCEPTOS.Item("DVIG").Total + DIASB - DIASR
	                    If DVIGG <= 0 Then DVIGG = 0
	                    If VB.Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
	                        factor = gPARAMS02.FondoAhorroSp
	                    Else
	                        factor = gPARAMS02.FondoAhorroCp
	                    End If
	                    ' A worker type starting with "S" uses FondoAhorroSp, any other uses
	                    ' FondoAhorroCp; e.g. salary 200, 15 days and factor 0.13 give 390, and
	                    ' Cap1 records the 15 days used.
	                    DCUOTA = .SueldoDiario * DVIGG * factor
	                    mCONCEPTOS.Item("42").Cap1 = DVIGG
	                    mCONCEPTOS.Item("42").Total = DCUOTA
	                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
	                        DCUOTA = 0
	                        mCONCEPTOS.Item("42").Cap1 = DCUOTA
	                        mCONCEPTOS.Item("42").Cap2 = DCUOTA
	                        mCONCEPTOS.Item("42").Cap3 = DCUOTA
	                        mCONCEPTOS.Item("42").Total = DCUOTA
	                        mCONCEPTOS.Item("42").Capturado = False
	                    End If
	                    ' The ceiling is applied only to the computed amount, not to a captured
	                    ' one, and takes effect through the Total assignment after the With
	                    ' blocks.
	                    If DCUOTA > YB Then DCUOTA = YB
	                End If
	            End With
	        End With
	        ' Exento is set equal to Total, so Gravado for 42 is always zero; EX42 mirrors the
	        ' amount and is added into the EXEN accumulator.
	        mCONCEPTOS.Item("42").Total = DCUOTA
	        'SE AGREGO PARA SUMA DE CONCEPTOS NO GRAVABLES PARA ISR
	        mCONCEPTOS.Item("EX42").Total = DCUOTA
	        mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX42").Total
	        mCONCEPTOS.Item("42").Exento = DCUOTA
	        mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento

	        ' Payroll type 6 clears 42 and EX42 after EXEN has already been incremented.
	        If mPERIODO.TipoNomina = 6 Then
	            mCONCEPTOS.Item("42").Total = 0
	            mCONCEPTOS.Item("EX42").Total = 0
	            mCONCEPTOS.Item("42").Exento = 0
	            mCONCEPTOS.Item("42").Gravado = 0
	        End If

	        'SI LA COMPANIA ES LA 001 SE VALIDA SI EL TRABAJADOR ES UNA DE LAS EXCEPCIONES
	        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
	            'SE BUSCA SI EL TRABAJADOR ESTA EXCENTO DE RECIBIR FONDO DE AHORRO.
	            rows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
	            ValidDepto = False
	            If rows.Length > 0 Then
	                ' Only the first matching row is read, and a DBNull flag counts as False.
	                ValidDepto = IIf(Not IsDBNull(rows(0).Item("COMP_EJECUTIVA")), rows(0).Item("COMP_EJECUTIVA"), False)
	            End If
	            'SE RESTA EL TOTAL DE FONDO DE AHORRO
	            If ValidDepto = True Then
	                ' For flagged workers a positive concept 13 is reduced by the final 42 total
	                ' and made fully taxable; e.g. 5000 minus 390 leaves 4610.
	                If mCONCEPTOS.Item("13").Total > 0 Then
	                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("42").Total
	                    mCONCEPTOS.Item("13").Exento = 0
	                    mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
	                End If
	            End If
	        End If
		Catch ex As Exception
			MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
		End Try
	End Function

    ''' <summary>
    ''' A captured 42A takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero; an
    ''' uncaptured one keeps its prior total, and it is never added to PGR1.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim oConcCaptura As CLS_CONCEPTO
		
		Try
			With mCONCEPTOS
				'*** VALIDA SI TODA LA CUOTA DE INTERESES ESTA CAPTURADA (CONC. 42A)
                oConcCaptura = .Item("42A")
                With oConcCaptura
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                    ' Both tax parts are left at zero regardless of the total.
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
		Catch ex As Exception
			MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
		End Try
	End Function
	
    ''' <summary>
    ''' Writes the same concept 43 as p_43_LiquidacionFondoAhorroTrabajador, so whichever of the two
    ''' runs later determines the 43 total that is added into PGR1 here.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("43").Capturado = True Then .Item("43").Total = .Item("43").Cap1
				'SE AGREGO PARA SUMA DE CONCEPTOS NO GRAVABLES PARA ISR
				.Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total
				.Item("43").Exento = 0
				.Item("43").Gravado = .Item("43").Total - .Item("43").Exento
			End With
		Catch ex As Exception
			MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
		End Try
	End Function
	
    ''' <summary>
    ''' A captured 44 takes the first nonzero Cap value; otherwise the total comes from the balance
    ''' "54" when that balance exists, and stays unchanged when it does not.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim conc As CLS_COLLECTION_CONCEPTOS
		Dim oConc As CLS_CONCEPTO
		
        Try
            conc = mANUALES
            With mCONCEPTOS
                oConc = .Item("44")
                If oConc.Capturado = True Then
                    If oConc.Cap1 <> 0 Then
                        oConc.Total = oConc.Cap1
                    ElseIf oConc.Cap2 <> 0 Then
                        oConc.Total = oConc.Cap2
                    ElseIf oConc.Cap3 <> 0 Then
                        oConc.Total = oConc.Cap3
                    Else
                        oConc.Total = 0
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        oConc.Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                oConc.Exento = 0
                oConc.Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador but uses concept 44A and the balance "54A".
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim conc As CLS_COLLECTION_CONCEPTOS
        Dim oConc As CLS_CONCEPTO

        Try
            conc = mANUALES
            With mCONCEPTOS
                oConc = .Item("44A")
                If oConc.Capturado = True Then
                    If oConc.Cap1 <> 0 Then
                        oConc.Total = oConc.Cap1
                    ElseIf oConc.Cap2 <> 0 Then
                        oConc.Total = oConc.Cap2
                    ElseIf oConc.Cap3 <> 0 Then
                        oConc.Total = oConc.Cap3
                    Else
                        oConc.Total = 0
                    End If
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        oConc.Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                oConc.Exento = 0
                oConc.Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
	
    ''' <summary>
    ''' When not captured, the total is the annual accumulation of 54 minus half of the 71 total;
    ''' e.g. 10000 and 400 give 9800, and Exento and Gravado are left as they were.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		Dim oConc As CLS_CONCEPTO
		
        Try
            With mCONCEPTOS
                oConc = .Item("43")
                If oConc.Capturado = True Then
                    If oConc.Cap1 <> 0 Then
                        oConc.Total = oConc.Cap1
                    ElseIf oConc.Cap2 <> 0 Then
                        oConc.Total = oConc.Cap2
                    ElseIf oConc.Cap3 <> 0 Then
                        oConc.Total = oConc.Cap3
                    Else
                        oConc.Total = 0
                    End If
                Else
                    oConc.Total = .Item("54").AcumuladoAnual - (.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same 54 and 71 inputs as the worker version, so when neither concept is captured 43
    ''' and 43A receive the same amount.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oConc As CLS_CONCEPTO

        Try
            With mCONCEPTOS
                oConc = .Item("43A")
                If oConc.Capturado = True Then
                    If oConc.Cap1 <> 0 Then
                        oConc.Total = oConc.Cap1
                    ElseIf oConc.Cap2 <> 0 Then
                        oConc.Total = oConc.Cap2
                    ElseIf oConc.Cap3 <> 0 Then
                        oConc.Total = oConc.Cap3
                    Else
                        oConc.Total = 0
                    End If
                Else
                    oConc.Total = .Item("54").AcumuladoAnual - (.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

	''' <summary>
	''' The uncaptured total sums 44, 44A and 28, e.g. 3000 + 3000 + 150 = 6150, so those three must
	''' be computed before this runs; a captured 44Z whose Cap values are all zero keeps its prior
	''' total.
	''' </summary>
	Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("44Z").Capturado Then
					If .Item("44Z").Cap1 <> 0 Then
						.Item("44Z").Total = .Item("44Z").Cap1
					ElseIf .Item("44Z").Cap2 <> 0 Then 
						.Item("44Z").Total = .Item("44Z").Cap2
					ElseIf .Item("44Z").Cap3 <> 0 Then 
						.Item("44Z").Total = .Item("44Z").Cap3
					End If
				Else
					.Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
				End If
				' The three source totals are cleared after consolidation so their amounts appear
				' only once, inside 44Z, even when 44Z was captured.
				.Item("44").Total = 0
				.Item("44A").Total = 0
				.Item("28").Total = 0
				.Item("44Z").Exento = 0
				.Item("44Z").Gravado = 0
			End With
		Catch ex As Exception
			MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
		End Try
	End Function
	
End Class
End Namespace
