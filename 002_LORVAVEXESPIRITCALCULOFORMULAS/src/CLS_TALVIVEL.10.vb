' Computes one worker's payroll for a period by calling this partial class's routines in a fixed
' order: day counts, perceptions, tax, deductions and provisions. All of them read and write
' totals in one shared concept collection keyed by concept code. ProcesarCalculoNomina drives the
' sequence, and workers not flagged for calculation get only their absence day counts and a zeroed
' payout. Helpers here turn captured foreign-currency amounts into net-pay adjustments, add
' taxable amounts to per-regulation buckets, settle deductions from captured values or balances,
' and find the last hire anniversary. Each routine shown catches its own exceptions and reports
' them in a message box rather than throwing.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_TALVIVEL
	Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region " BASICAS " 

	''' <summary>
	''' Fallback for workers excluded from calculation. It copies the worker's incapacity, vacation
	''' and absence days into DINCAP, DVAC and DAUS, then zeroes one payout concept and leaves the
	''' other as it was.
	''' </summary>
	Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
			mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
			mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
			' The payment type is trimmed and upper-cased before comparing, so " tarjeta " also
			' matches. Card and cheque payers have CHEQ zeroed, and every other payment type has
			' TOTA zeroed.
			If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then

				mCONCEPTOS("CHEQ").Total = 0

			Else
				mCONCEPTOS("TOTA").Total = 0
			End If

		Catch ex As Exception
			MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
		End Try

	End Function

    ''' <summary>
    ''' Does nothing unless concept 01A has a nonzero capture. For each of 01A, 61 and 50, the first
    ''' nonzero of Cap1, Cap2 and Cap3 wins. For 01A, Cap1 is multiplied by the global exchange rate
    ''' while Cap2 and Cap3 are used as they are, and half of the resulting total becomes the
    ''' default for 61.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

                Dim DiasE As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim VariabledesTipoCambio As Double

                Dim Vartotal As Double

                VariabledesTipoCambio = mCONCEPTOS("50").Total

                'dolares
                If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or mCONCEPTOS("01A").Cap3 <> 0 Then
                    If mCONCEPTOS("01A").Cap1 <> 0 Then
                        ' Example: Cap1 of 100 with TipoCambio 17 gives a Total of 1700 and
                        ' Vartotal of 850.
                        mCONCEPTOS("01A").Total = (mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio)
                        Vartotal = mCONCEPTOS("01A").Total / 2
                    ElseIf mCONCEPTOS("01A").Cap2 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap2
                        Vartotal = mCONCEPTOS("01A").Total / 2
                    ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                        Vartotal = mCONCEPTOS("01A").Total / 2
                    End If

                    ' 61 is resolved before 50 because the uncaptured branch of 50 reads 61's
                    ' Total.
                    If mCONCEPTOS("61").Cap1 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                    ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                    ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                    Else
                        ' With nothing captured, 61 is half of 01A less the current Total of 65A,
                        ' e.g. 850 - 0 = 850. The result is written back to Cap1 and flagged as
                        ' captured, so a later run takes the Cap1 branch and keeps this amount
                        ' instead of recomputing it. InsertIncidencia is called with the worker's
                        ' key.
                        mCONCEPTOS("61").Total = Vartotal - mCONCEPTOS("65A").Total
                        mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                        mCONCEPTOS("61").Capturado = True
                        mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' 50 follows the same precedence. With Cap1 set, Total is Cap1 less CHEQ and
                    ' Cap1 itself is kept, so a later run does not take CHEQ off twice.
                    If mCONCEPTOS("50").Cap1 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                        mCONCEPTOS("50").Capturado = True
                        mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                    ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                    Else
                        ' With nothing captured, 50 is 61 less CHEQ, e.g. 850 - 300 = 550. Cap1
                        ' stores 61 (not the net) and is flagged like 61 above.
                        mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                        mCONCEPTOS("50").Capturado = True
                        mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

#Region " DEDUCCIONES "

	Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try


			Dim oConcepto As CLS_CONCEPTO


			For Each oConcepto In mCONCEPTOS
				If InStr(gPARAMS02.ConceptosIETU, oConcepto.Clave.Trim()) Then

				End If


			Next

		Catch ex As Exception
			MessageBox.Show("c_IETU() : " & ex.Message)
		End Try
	End Function

#End Region

#End Region

#Region " REGLAMENTOS "
	''' <summary>
	''' Adds a concept's taxable part, Total less Exento, to PGR1, PGR2 or PGR3, chosen by its
	''' Reglamento code 80, 86 or 79; any other code adds nothing. Example: Total 1000 and Exento
	''' 250 under Reglamento 86 adds 750 to PGR2.
	''' </summary>
	Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		Try
			Select Case mCONCEPTO.Reglamento

				Case 80 'A
					' The bucket is added to rather than assigned, so its Total must start from
					' zero before a pass over the concepts, or amounts are counted twice.
					With mCONCEPTOS("PGR1")
						.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
					End With

				Case 86 'G
					With mCONCEPTOS("PGR2")
						.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
					End With

				Case 79
					With mCONCEPTOS("PGR3")
						.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
					End With
			End Select
		Catch ex As Exception
			MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
		End Try

	End Sub

#End Region

#Region " PROTECTED -------------------------------------------------------------------------- "

	''' <summary>
	''' Settles every deduction concept, with type D compared trimmed and case-insensitively. A
	''' captured deduction takes its first nonzero Cap1, Cap2 or Cap3, or zero if all three are
	''' zero. An uncaptured one changes only when AplicaSaldos is set and the concept keeps a
	''' balance; then fnCALCULaSALDoCONCEPTo works it out from mSALDOS with the given Operacion
	''' code. Otherwise its Total stays as earlier steps left it.
	''' </summary>
	Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
							ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
							ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
							ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

		Try

			For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

				If mCONCEPTO.TipoConcepto.Trim().ToUpper() = "D" Then

					If mCONCEPTO.Capturado Then
						If mCONCEPTO.Cap1 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap1
						ElseIf mCONCEPTO.Cap2 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap2
						ElseIf mCONCEPTO.Cap3 <> 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap3
						Else
							mCONCEPTO.Total = 0
						End If
					Else

						If AplicaSaldos Then
							If mCONCEPTO.IsManejaSaldo Then
								fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
							End If
						End If
					End If
					' Exento and Gravado are cleared for every deduction, captured or not.
					mCONCEPTO.Exento = 0
					mCONCEPTO.Gravado = 0

				End If

			Next

		Catch ex As Exception
			MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
		End Try

	End Sub


    ''' <summary>
    ''' Returns the most recent hire-date anniversary on or before today. A worker whose
    ''' anniversary falls today gets today's date. Example: hired on 15 March, today is 10 June, so
    ''' this year's 15 March; on 10 February, last year's.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim ultimo As Date
        Dim Mes As Integer
        Dim Dia As Integer

        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day

        Dim difdias As Integer

        ' A 29 February hire date becomes 28 February in a non-leap year, so the date is still
        ' valid. The date is built from its parts, so no culture is involved.
        If (Mes = 2 And Dia = 29) AndAlso Not DateTime.IsLeapYear(Date.Now.Year) Then
            ultimo = New Date(Date.Now.Year, Mes, Dia - 1)
        Else
            ultimo = New Date(Date.Now.Year, Mes, Dia)
        End If

        ' DateDiff in days counts the midnight boundaries crossed, and ultimo has no time part. So
        ' the anniversary day itself gives 0 and is returned, and only a date still ahead this
        ' year gives a negative count.
        difdias = DateDiff(DateInterval.Day, ultimo, Date.Now)
        If difdias >= 0 Then
            Return ultimo
        Else
            ' La fehca que salió no es mayor a la actual, es en el mismo mes por mencionar alguna
            ' si es así, le restamos un año y se la hechamos al calculo del siguiente aniversario.
            If (Mes = 2 And Dia = 29) AndAlso Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                ' The leap check here uses the previous year, since that is the year being built.
                ' Example: hired on 29 February, today is 10 January of a leap year. This year's
                ' date is still ahead and the previous year is not a leap year, so 28 February of
                ' last year is returned.
                ultimo = New Date(Date.Now.Year - 1, Mes, Dia - 1)
            Else
                ultimo = New Date(Date.Now.Year - 1, Mes, Dia)
            End If

            Return ultimo
        End If

    End Function


	''' <summary>
	''' Runs the full calculation for a worker flagged for it. Day counts come first, then
	''' perceptions, then the perception, exempt and taxed totals, then deductions settled from
	''' captures and balances, income tax, the remaining deductions, employer provisions, and
	''' finally the closing totals and payout concept. Every step shares mCONCEPTOS, so moving a
	''' call changes which values later calls find there.
	''' </summary>
	Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina

		Try

					If mTRABAJADOR.CalcularNomina Then


                        With Me
                            ' Every day-count concept is filled before any p_ step runs.
                            .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            ' The seventh-day count runs only when the trimmed period category is
                            ' exactly SEMANAL, and the comparison is case-sensitive.
                            ' p_02_SeptimoDia still runs for every period.
                            If mPERIODO.Categoria.Trim() = "SEMANAL" Then
                                .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            End If

							.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            ' 2do Calculo
							.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
							.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
							.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
							.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
							.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
							.p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
							.p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
							.p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
							.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
							.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							
                            .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
							.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

							.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

							.p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                            .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)



							.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
						
						
                            ' Totals are taken here, before the tax and deduction steps below.
                            ' c_PERC_PERCEPCIONES_ runs again near the end, so the final
                            ' perception total sees whatever the intervening steps have changed.
                            .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            ' Deductions are settled before income tax, with balances applied and
                            ' operation code N.
                            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                            ' Table 99 picks the tax routine from gPARAMS02.ISPTProyectaPeriodo,
                            ' and any value other than 1, 2 or 3 runs no income tax step at all.
                            ' Every other table goes to d_51_ISPT_SegunTabla.
                            If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                                Select Case gPARAMS02.ISPTProyectaPeriodo
                                    Case 1
                                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 2
                                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                    Case 3
                                        .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                End Select
                            Else
								.d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							End If

							.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
							

                            .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                            .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
							
                            .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
							.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
							.d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
							.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
							.d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

							.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							
							.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

							.d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
							.d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                            .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_73_SeguroCroc_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_77_ServiCroc_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            ' Employer provisions are computed after all deductions and before the
                            ' closing totals.
                            .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							' The payout concept is computed after the final perception and
							' deduction totals.
							.c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
							.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        End With
                    Else
                        ' Workers not flagged for calculation get only day counts and a zeroed
                        ' payout concept; no perception, tax or deduction step runs for them.
                        c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

		Catch ex As Exception
			' An exception from any step skips every call after it for this worker and is only
			' shown in a message box. The concepts keep whatever the earlier steps wrote.
			MessageBox.Show("CLS_ZENRANOR.ProcesarCalculo : " & ex.Message)
		End Try
	End Sub

#End Region

End Class
