' Computes payroll deduction amounts for one worker and one period by writing the Total of entries
' in a concept collection keyed by concept code. The result is delivered only by changing the
' collection; no function returns a meaningful value. Most methods copy the captured amount Cap1
' into Total when the concept is marked Capturado. A few derive the amount instead: from the
' annual accumulated figure, from the worker's type and company, from the daily wage, or from
' CLS_CONCEPTO.GetSobreGiro. The last two methods move fractional remainders of the net amount
' (TOTA or CHEQ) into DEDU, so they must run after those totals exist.
Imports System.Windows.Forms

Partial Public Class CLS_TORRELIX
	Implements I_FORMULARIO

#Region "formulas"
    ''' <summary>
    ''' Spreads a fixed policy amount (gPARAMS02.PolizaSeguroInfonavit) over the periods of a
    ''' two-month block, but only for workers whose concept 56 has a nonzero total. A manually
    ''' captured amount takes priority over the spread. The annual collection supplies how much of
    ''' the policy has already been charged in the current block.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        ' Inside this innermost With, a bare .Item resolves to mCONCEPTOS, so the
                        ' annual collection is always named explicitly as mANUALES.
                        With mCONCEPTOS
                            '-INFONAVIT-
                            If .Item("56").Total <> 0 Then
                                If .Item("66").Capturado Then
                                    ' The first nonzero of Cap1, Cap2, Cap3 wins. For example,
                                    ' Cap1 = 0 and Cap2 = 120 gives 120. If all three are zero,
                                    ' the final branch assigns Cap1, which gives zero.
                                    If .Item("66").Cap1 <> 0 Then .Item("66").Total = .Item("66").Cap1 Else _
                                    If .Item("66").Cap2 <> 0 Then .Item("66").Total = .Item("66").Cap2 Else _
                                    If .Item("66").Cap3 <> 0 Then .Item("66").Total = .Item("66").Cap3 Else _
                                        .Item("66").Total = .Item("66").Cap1
                                Else
                                    ' Once the accumulated amount reaches the policy, further
                                    ' periods in the block charge nothing.
                                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        If mPERIODO.IsBimestreFin Then
                                            ' The closing period charges whatever is still owed
                                            ' rather than the even share, so the block adds up to
                                            ' exactly the policy. For example, with a policy of
                                            ' 100 over 3 periods, the first two periods charge
                                            ' 33.333… each, and the last charges 100 − 66.666… =
                                            ' 33.333….
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        Else
                                            ' This is the even share per period. For example, a
                                            ' policy of 300 with 4 periods per block gives 75 per
                                            ' period.
                                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                        End If
                                    Else
                                        ' The policy is already fully covered in this block, so
                                        ' nothing more is deducted.
                                        .Item("66").Total = 0.0
                                    End If
                                End If
                            Else
                                ' Without a concept 56 amount the total is forced to zero, even if
                                ' an amount was captured.
                                .Item("66").Total = 0.0
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' Every method reports errors in a message box prefixed with its own name instead of
            ' rethrowing. The payroll run then continues with whatever Total held before the
            ' failure.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This shows the pass-through pattern that most methods below repeat for their own code. When
    ''' Capturado is set, Cap1 becomes Total. Otherwise Total is left untouched, so it keeps
    ''' whatever value it already had.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then .Item("67").Total = .Item("67").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then .Item("68A").Total = .Item("68A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For code 77, a captured Cap1 wins. Otherwise only worker types starting with "SM" are
    ''' charged, using a rule that depends on the trimmed company key. Workers of other types, or of
    ''' other companies, keep their existing Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid of the trimmed type is compared against "SM". A type shorter than
                        ' two characters simply fails the comparison rather than raising an error.
                        If Mid(.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                            If .ClaveCompania.Trim() = "001" Or
                                .ClaveCompania.Trim() = "002" Then
                                ' The charge is 5% of the daily wage times the DNOM total, so DNOM
                                ' must already be computed. For example, a daily wage of 400 with
                                ' DNOM = 7 gives 400 × 0.05 × 7 = 140.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim() = "004" Then
                                ' Company "004" pays a flat amount regardless of wage or days.
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This writes the same code "69" with the same rule as d_69_DESCUENTO_TIENDA_, so calling
    ''' either gives the same Total.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

	''' <summary>
	''' This shares code "73" and its rule with d_73_CUOTA_REPOSICION_EQ_.
	''' </summary>
	Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									ByVal mPERIODO As CLS_PERIODO,
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' This also writes code "77", as d_77_CUOTA_SINDICAL_MUSICOS_ does. Whichever method runs last
	''' determines the value. Unlike the pass-through methods, it resets Total to zero first, so an
	''' uncaptured concept yields zero.
	''' </summary>
	Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									ByVal mPERIODO As CLS_PERIODO,
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				With mTRABAJADOR
					mCONCEPTOS.Item("77").Total = 0
					If mCONCEPTOS.Item("77").Capturado Then
						' Cap1 is read as a number of hours, priced at one eighth of the daily
						' wage. For example, a daily wage of 480 and Cap1 = 3 gives 60 × 3 = 180.
						If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
						' A nonzero Cap2 is a direct amount that overrides the hours calculation.
						' For example, with Cap1 = 3 and Cap2 = 200, the Total is 200.
						If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
					End If
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
		End Try
	End Function

	Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									ByVal mPERIODO As CLS_PERIODO,
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
		End Try
	End Function

	Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
							ByVal mPERIODO As CLS_PERIODO,
							ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
		End Try
	End Function

	Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									ByVal mPERIODO As CLS_PERIODO,
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
		End Try
	End Function


	Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
												ByVal mPERIODO As CLS_PERIODO,
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
		End Try
	End Function
	Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
												ByVal mPERIODO As CLS_PERIODO,
												ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
			End With
		Catch ex As Exception
			MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
		End Try
	End Function

	Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									ByVal mPERIODO As CLS_PERIODO,
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim ua As Double
			With mCONCEPTOS
				With mTRABAJADOR
					With mPERIODO
						' Cap1 is overwritten on every call with the amount from GetSobreGiro,
						' keyed by the trimmed worker key, the current sequence and the period
						' key. Any manually captured value for "99" is therefore discarded.
						mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
						mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Cuts the net amount down to a whole number and books the cut-off fraction, including the
	''' worker's AJUSTE_anterior carry, as deduction AJUS. Workers paid in cash (TipoPago
	''' "EFECTIVO", compared case-insensitively after trimming) use TOTA; all others use CHEQ.
	''' Running it twice would move the fraction again, so it belongs once, after the net totals and
	''' DEDU are final.
	''' </summary>
	Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									ByVal mPERIODO As CLS_PERIODO,
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim valor As Integer
			With mCONCEPTOS
				If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
					' Decimal.Truncate drops the fraction toward zero, and negative sums follow
					' the same rule: −10.4 becomes −10, leaving AJUS = −0.4. A sum outside the
					' Int32 range makes Convert.ToInt32 throw, which is reported by the Catch.
					valor = Convert.ToInt32(Decimal.Truncate(New Decimal(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
					' This is the fraction removed. For example, TOTA = 1234.56 with
					' AJUSTE_anterior = 0.30 gives a sum of 1234.86, valor = 1234 and AJUS = 0.86.
					.Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - valor
					.Item("TOTA").Total = valor
					' The removed fraction is added to the deductions, so net pay plus deductions
					' still accounts for it.
					.Item("DEDU").Total += .Item("AJUS").Total
				Else
					valor = Convert.ToInt32(Decimal.Truncate(New Decimal(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
					.Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - valor
					.Item("CHEQ").Total = valor
					.Item("DEDU").Total += .Item("AJUS").Total
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Applies only to cash-paid workers. It rounds TOTA to a whole amount and books the difference
	''' as REDO within DEDU; other payment types are left unchanged. If d_AJUS_AJUSTES_ has already
	''' made TOTA whole, REDO here comes out as 0.
	''' </summary>
	Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
									ByVal mPERIODO As CLS_PERIODO,
									ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim redondeo, totalRedondeo As Double
			With mCONCEPTOS
				If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
					' Math.Round with no mode rounds halves to the even neighbour: 1234.50 becomes
					' 1234, while 1235.50 becomes 1236.
					totalRedondeo = System.Math.Round(.Item("TOTA").Total, 0)
					' The difference is negative when the total is rounded up. For example,
					' 1234.70 rounds to 1235, so REDO = −0.30 and DEDU is reduced by 0.30.
					redondeo = .Item("TOTA").Total - totalRedondeo
					' Rounding to two decimals strips floating-point noise from the subtraction,
					' such as 0.2999999 becoming 0.30.
					redondeo = System.Math.Round(redondeo, 2)
					.Item("REDO").Total = redondeo
					.Item("TOTA").Total = totalRedondeo
					.Item("DEDU").Total += .Item("REDO").Total
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
		End Try
	End Function
#End Region

End Class
