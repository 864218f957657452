' Computes one worker's payroll concepts for one period: employer provisions, per-type totals, net
' pay split by payment method, exempt and taxed sums, and the 2% payroll and IETU bases. Each
' method reads the worker, the period and the shared concept collection, and writes results into
' the Total of named concepts in that collection. Later methods depend on earlier ones, so PERC
' and DEDU must be filled before the net-pay methods, and EXEN before its deductible split. The
' provisions read DNOM, DPEND and DAUS, which they expect to be filled already. Each method
' catches its own exceptions and shows them in a message box, so a failure leaves the collection
' as it stood at that point.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_MOS
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_GLOBAL
Imports LORVAVEX.CONTROLPERSONAL.CLS_LOG

Partial Public Class CLS_CRYSTAL_MOS : Implements I_FORMULARIO

	''' <summary>
	''' Employer housing provision: 5% of the integrated salary times the paid days, with one extra
	''' day in the case below and the DAUS days taken off.
	''' </summary>
	Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mTRABAJADOR
				Dim mCON As CLS_COLLECTION_CONCEPTOS
				Dim mAJUSTE As Integer, fauS As Integer
				Dim DIARIO As Integer

				mCON = mCONCEPTOS
				With mPERIODO

					DIARIO = System.DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
					mAJUSTE = 0
					' The extra day applies only when all of these hold: the period starts in a
					' 31-day month, its category begins with "Q", it is a month-end period, the
					' worker type begins with "C", and the PagoConfianza parameter is on. Because
					' And does not short-circuit, every condition is evaluated even after one
					' fails.
					If DIARIO = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
						mAJUSTE = 1
					End If

					' DAUS days are subtracted from the paid days, so that concept must already be
					' computed for this worker.
					fauS = mCONCEPTOS.Item("DAUS").Total

					' Example: an integrated salary of 500, 15 days, an extra day of 1 and 2 DAUS
					' days give 500 × 14 × 0.05 = 350.
					mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * ((.Dias + mAJUSTE) - fauS) * 0.05

				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Christmas-bonus provision from the bonus days in the integration table for the worker type
	''' and seniority, prorated over 365 days and applied to the DNOM plus DPEND days.
	''' </summary>
	Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
            With mCONCEPTOS
                Dim mANTIGUEDAD As Integer
                ' Completed years plus one: a hire in December with a period ending the next
                ' January gives 0 + 1 = 1.
                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDiasAguinaldo As Integer
                Dim mImporteAguinaldo As Double
                Dim mrows() As DataRow
                ' The seniority is matched as quoted text against the antiguedad column, and only
                ' the first matching row is used.
                mrows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If mrows.Length > 0 Then
                    mDiasAguinaldo = CInt(mrows(0).item("dias_aguinaldo"))
                    ' Example: 15 bonus days, 15 DNOM days, 0 DPEND days and a daily salary of 300
                    ' give 15/365 × 15 × 300 ≈ 184.93.
                    mImporteAguinaldo = ((mDiasAguinaldo / 365) * (.Item("DNOM").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario
                End If
                ' When no table row matches, the amount keeps its default of 0, and that 0 is
                ' still written to PROAG.
                .Item("PROAG").Total = mImporteAguinaldo
            End With
		Catch ex As Exception
			MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same bonus formula as PROAG, but the one-day month-end adjustment is added to the days, and
	''' the result goes to AGUI.
	''' </summary>
	Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
                Dim mAJUSTE As Integer, DIARIO As Integer
				Dim mANTIGUEDAD As Integer
				Dim mDiasAguinaldo As Integer
				Dim mImporteAguinaldo As Double
				Dim mrows() As DataRow
                ' Inside the inner With, the dotted members refer to the period. After both blocks
                ' close, .Item refers again to the concept collection.
                With mTRABAJADOR
                    With mPERIODO

                        DIARIO = System.DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
                        mAJUSTE = 0

                        If DIARIO = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            mAJUSTE = 1
                        End If

                    End With
                End With
                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
				mrows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If mrows.Length > 0 Then
                    mDiasAguinaldo = CInt(mrows(0).item("dias_aguinaldo"))
                    ' Example: 15 bonus days, 15 DNOM days, 0 DPEND days, an extra day of 1 and a
                    ' daily salary of 300 give 15/365 × 16 × 300 ≈ 197.26.
                    mImporteAguinaldo = ((mDiasAguinaldo / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + mAJUSTE)) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = mImporteAguinaldo
            End With
		Catch ex As Exception
			MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Vacation provision: it works like AGUI, extra day included, but uses the table's
	''' dias_vacaciones column and writes to PVAC. When no row matches, PVAC gets 0.
	''' </summary>
	Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
                Dim mAJUSTE As Integer, DIARIO As Integer
				Dim mANTIGUEDAD As Integer
                Dim mDiasVacaciones As Integer
				Dim mImporteVacaciones As Double
				Dim mrows() As DataRow
                With mTRABAJADOR
                    With mPERIODO

                        DIARIO = System.DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
                        mAJUSTE = 0
                        If DIARIO = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            mAJUSTE = 1
                        End If
                    End With
                End With

                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                mrows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If mrows.Length > 0 Then
                    mDiasVacaciones = CInt(mrows(0).item("dias_vacaciones"))
                    mImporteVacaciones = ((mDiasVacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + mAJUSTE)) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = mImporteVacaciones
            End With
		Catch ex As Exception
			MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Vacation-premium provision: the prorated vacation amount scaled by the table's
	''' porcentaje_prima, which is read as a percentage. No month-end adjustment is applied here.
	''' </summary>
	Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
                Dim mANTIGUEDAD As Integer
                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDiasVacaciones As Integer
                Dim porcentajePrima As Double
                Dim mImportePrima As Double
                Dim mrows() As DataRow
                mrows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If mrows.Length > 0 Then
                    mDiasVacaciones = CInt(mrows(0).item("dias_vacaciones"))
                    porcentajePrima = CDbl(mrows(0).item("porcentaje_prima"))
                    ' Example: 6 vacation days, 15 days worked, a daily salary of 300 and a
                    ' premium of 25 give 6/365 × 15 × 300 × 0.25 ≈ 18.49.
                    mImportePrima = ((mDiasVacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (porcentajePrima / 100)
                End If
                .Item("PROPV").Total = mImportePrima
            End With
		Catch ex As Exception
			MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Retirement-savings provision: the same day count as PINFP, extra day and DAUS subtraction
	''' included, at 2% instead of 5%.
	''' </summary>
	Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCON As CLS_COLLECTION_CONCEPTOS
			Dim mAJUSTE As Integer, fauS As Integer
			Dim fSAR As Double
			Dim DIARIO As Integer

			mCON = mCONCEPTOS
			With mPERIODO

				DIARIO = System.DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
				mAJUSTE = 0
				If DIARIO = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
					mAJUSTE = 1
				End If
				fauS = mCONCEPTOS.Item("DAUS").Total

				' Example: an integrated salary of 500, 15 days, an extra day of 1 and 2 DAUS days
				' give 500 × 14 × 0.02 = 140.
				fSAR = mTRABAJADOR.SueldoIntegrado * ((.Dias + mAJUSTE) - fauS) * 0.02
				mCONCEPTOS.Item("SAR").Total = fSAR

			End With
		Catch ex As Exception
			MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sets a fixed sports allowance of 210 only for active workers of type "SAB" in company "003"
	''' and branch "043".
	''' </summary>
	Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
                Dim fDeportes As Double
				With mTRABAJADOR
                    If .Activo Then
                        Select Case .TipoTrabajador.Trim
                            Case "SAB"
                                ' For any other worker, AYDE is not touched, so it keeps whatever
                                ' value it already holds.
                                If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                    mCONCEPTOS.Item("AYDE").Total = 210
                                End If
                        End Select
                    End If
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Sums the perception concepts into PERC and the adjustment-class perceptions into NOGR.
	''' </summary>
	Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			' Both targets are zeroed first, because the loop adds to them with +=. Without the
			' reset, a repeated run would add onto the old totals.
			mCONCEPTOS.Item("PERC").Total = 0
			mCONCEPTOS.Item("NOGR").Total = 0
			Dim mCON As CLS_CONCEPTO
			For Each mCON In mCONCEPTOS
				If mCON.TipoConcepto.Trim = "P" And mCON.Totaliza Then
					Dim mC As CLS_CONCEPTO
					mC = mCONCEPTOS.Item("PERC")
					mC.Total += mCON.Total
				End If
				' NOGR takes every perception of class "AJUSTE", whether or not the concept is
				' flagged Totaliza.
				If mCON.TipoConcepto.Trim = "P" And mCON.ClaseCon.Trim = "AJUSTE" Then
					Dim mC As CLS_CONCEPTO
					mC = mCONCEPTOS.Item("NOGR")
					mC.Total += mCON.Total
				End If
			Next
		Catch ex As Exception
			MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Sums every deduction flagged Totaliza into DEDU, after zeroing it for the same reason as
	''' PERC.
	''' </summary>
	Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			mCONCEPTOS.Item("DEDU").Total = 0
			Dim mCON As CLS_CONCEPTO
			For Each mCON In mCONCEPTOS
				If mCON.TipoConcepto.Trim = "D" And mCON.Totaliza Then
					Dim mC As CLS_CONCEPTO
					mC = mCONCEPTOS.Item("DEDU")
					mC.Total += mCON.Total
				End If
			Next
		Catch ex As Exception
			MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Net pay is PERC minus DEDU, so both must be computed first. All three payment concepts are
	''' zeroed, and the net goes to the one that matches the payment type, compared trimmed and
	''' upper-cased.
	''' </summary>
	Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
                Dim fCheque As Double
				fCheque = .Item("PERC").Total - .Item("DEDU").Total
				.Item("CHEQ").Total = 0
				.Item("TOTA").Total = 0
				.Item("TARJ").Total = 0
				' A payment type other than these three leaves TARJ, CHEQ and TOTA all at 0.
				If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
					.Item("TARJ").Total = fCheque
				ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
					.Item("CHEQ").Total = fCheque
				ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
					.Item("TOTA").Total = fCheque
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same net-pay split as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling when there are
	''' deductions.
	''' </summary>
	Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
                Dim fCheque As Double
                fCheque = .Item("PERC").Total - .Item("DEDU").Total
                Dim kkl As Integer
                With mTRABAJADOR
                    With mPERIODO
                        ' The overdraft call receives the worker's key, the period's
                        ' SecuenciaActual and key, and the net amount, even when that amount is
                        ' positive. Its return value is stored but never read. When DEDU is 0,
                        ' SGIRO is not touched.
                        If Not mCONCEPTOS.Item("DEDU").Total = 0 Then
                            kkl = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, CDbl(fCheque), .Clave.Trim)
                            ' Example: PERC 1000 and DEDU 1200 give a net of -200. SGIRO becomes
                            ' 200, and the payment concept still receives -200.
                            If fCheque < 0 Then
                                Dim fKKL As Double
                                fKKL = fCheque * -1
                                mCONCEPTOS.Item("SGIRO").Total = fKKL
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If
                    End With
                End With


                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = fCheque
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = fCheque
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = fCheque
                End If
            End With
		Catch ex As Exception
			MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Only for card or cheque payment: CHEQ1 is PERC minus concepts 51, 59, 65 and REDO. For any
	''' other payment type, CHEQ1 is not touched.
	''' </summary>
	Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
				With mCONCEPTOS
					.Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
				End With
			End If
		Catch ex As Exception
			MessageBox.Show("c_CHEQ1_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Only for cash payment: TOTA is set to PERC minus DEDU. For any other payment type, TOTA is
	''' not touched.
	''' </summary>
	Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
				With mCONCEPTOS
					.Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
				End With
			End If
		Catch ex As Exception
			MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Adds up the exempt portions into EXEN, which is always overwritten because the sum starts
	''' from a local 0.
	''' </summary>
	Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
            Dim fExento As Double = 0
            Dim mCON As CLS_CONCEPTO
            For Each mCON In mCONCEPTOS
                ' A perception counts only when its total is nonzero. Concept "49" counts whatever
                ' its type or total, and a single If means it is never added twice.
                If (mCON.TipoConcepto.Trim = "P" And mCON.Total <> 0) Or mCON.Clave.Trim = "49" Then fExento += mCON.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = fExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part, EXDED, and a non-deductible part, EXNDE, using
    ''' FactorSubcidio as a percentage. When the factor is 0, neither concept is touched.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mFactor As Double
                    mFactor = gPARAMS02.FactorSubcidio / 100
                    ' Example: EXEN 1000 with a factor of 30 gives 300 to EXDED and 700 to EXNDE.
                    Dim f_exden As Double = .Item("EXEN").Total * mFactor
                    Dim f_exnde As Double = .Item("EXEN").Total - f_exden
                    .Item("EXDED").Total = f_exden
                    .Item("EXNDE").Total = f_exnde
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
		End Try
	End Function
    ''' <summary>
    ''' Sums the taxed portions by regulation number. Regulation 80 goes to PGR1, 86 to PGR2 and 79
    ''' to PGR3, whatever the local variable names suggest.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim REgla79 As Double = 0
        Dim REgla86 As Double = 0
        Dim REgla45 As Double = 0
        Try

            Dim mCON As CLS_CONCEPTO
            For Each mCON In mCONCEPTOS
                ' Concepts with any other regulation number are ignored. If the loop fails, none
                ' of the three targets is written.
                Select Case mCON.Reglamento
                    Case 80
                        REgla79 += mCON.Gravado
                    Case 86
                        REgla86 += mCON.Gravado
                    Case 79
                        REgla45 += mCON.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = REgla79
            mCONCEPTOS.Item("PGR2").Total = REgla86
            mCONCEPTOS.Item("PGR3").Total = REgla45
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
	''' <summary>
	''' Builds the 2% payroll-tax amount and its base from the Conceptos2pSn list, and the IETU base
	''' from the ConceptosIETU list. Spaces are removed from both lists before matching.
	''' </summary>
	Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			' All three targets are zeroed first, because the loop adds to them with +=.
			mCONCEPTOS.Item("2%SN").Total = 0
			mCONCEPTOS.Item("B2%N").Total = 0

			mCONCEPTOS.Item("BIETU").Total = 0

			Dim mCON As CLS_CONCEPTO
			Dim mcad As String
			For Each mCON In mCONCEPTOS
				mcad = mCON.Clave.Trim & ","
				' InStr returns a position, and any nonzero position counts as True. The list is
				' wrapped in commas and searched for ",key,", so only a whole entry of
				' Conceptos2pSn matches, the last one included.
				If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mcad) And _
							mCON.TipoConcepto.Trim = "P" And _
							Not mCON.Total = 0 And _
							mCON.Totaliza Then
					Dim mC As CLS_CONCEPTO
					mC = mCONCEPTOS.Item("2%SN")
					' The tax is the total times the _2PorcientoSobreNomina parameter. For
					' example, a total of 2000 and a rate of 0.02 add 40 to 2%SN and 2000 to B2%N.
					mC.Total += mCON.Total * gPARAMS02._2PorcientoSobreNomina
					mC = mCONCEPTOS.Item("B2%N")
					mC.Total += mCON.Total
				End If
				' The IETU list is matched on whole entries, and the concept's type, its total
				' and its Totaliza flag are all ignored.
				If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCON.Clave.Trim & ",") <> 0 Then
					Dim mC As CLS_CONCEPTO
					mC = mCONCEPTOS.Item("BIETU")
					mC.Total += mCON.Total
				End If
			Next
		Catch ex As Exception
			MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
		End Try
	End Function
End Class
