' Computes deduction concepts for one worker in one payroll period by reading and writing entries
' of the shared concept collection, keyed by code strings such as "52", "53" or "56". The methods
' pass results to each other only through that collection: d_52_Imss fills "52" and "52A" and can
' raise "DNOM"; d_52A keeps "52A"; d_53D reads "53"; d_55 reads "52"; d_56 reads "DNOM". A formula
' therefore sees another's result only if it runs after it. A manually captured value (Capturado
' with Cap1 to Cap3) overrides the calculated one. Rates and lookup rows come from module-level
' tables and from gPARAMS02. Each method catches its own exceptions and shows them in a message
' box prefixed with its name, so any totals it has already written stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.LIBRO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.ConnectionState
Imports Microsoft.VisualBasic
Imports LORVAVEX.MINETRA.FRAMEWORK
Imports LORVAVEX.NOMINA.Data
Imports LORVAVEX.NOMINA.Logic
Imports System.Data
Partial Public Class CLS_CALDENOR2
	Implements I_FORMULARIO

#Region "CONCEPTOS GLOBALES"

	''' <summary>
	''' Builds the "52" total from five rate components over several day counts, and copies part of
	''' it into "52A". Each day count starts from nominal days and subtracts the "DINCAP", "DIASM"
	''' and "DIAST" totals. Rates come from the newest dbPORCIMSS row.
	''' </summary>
	Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
														ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
														ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, operacion As String) 'Implements I_FORMULARIO.d_52_Imss
		Try
			With mCONCEPTOS
				Dim concepto As CLS_CONCEPTO


				With mPERIODO
					With mTRABAJADOR

						Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
						' The base unit is the daily UMA when the concept's AplicaUma is "SI",
						' otherwise SalarioMinimoDf. It serves both as the exclusion threshold
						' multiplier and as the cap unit.
						Dim uma_aux As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
						Dim salario_minimioDF As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

						' The month length comes from the period's start date, so a period that
						' crosses months uses its first month.
						Dim DiasEnElMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


						Dim DIASUS As Integer
						DIASUS = mANUAL("DAUS").AcumuladoMensual
						DIASUS = DIASUS - (mANUAL("DINCAP").AcumuladoMensual + mANUAL("DIASM").AcumuladoMensual + mANUAL("DIAST").AcumuladoMensual)

						Dim DIAUS As Integer = 0
						If DIAUS < 7 Then
							DIASUS = 0
						Else
							DIASUS = DIASUS - 7
						End If

						' DIASUS2 is this period's "DAUS" total less the three absence totals.
						' DIASHT and DIASHT2 subtract it again below.
						Dim DIASUS2 As Integer = mCONCEPTOS("DAUS").Total
						DIASUS2 = DIASUS2 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

						Dim DIASTVIGENTES As Integer = DIASUS + DIASUS2
						DIASTVIGENTES = IIf(DIASTVIGENTES < 0, 0, DIASTVIGENTES)

						' Nominal days are the sum of the "DVIG" and "DPEND" totals.
						Dim DiasNominales As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total
						Dim DiasExtra As Integer = 0

						'Si el periodo es quincenal, bimestral o mensual y es el último del mes y el trabajador tiene categoria de Confianza y la compañia paga prepago de IMSS a empleados de confianza
						'se deberá considerar el día 31 extra y para que el cálculo de la prima de riesgo de trabajo sea más preciso
						If DiasEnElMes = 31 And
							 (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
							 And mPERIODO.IsMesFin _
							 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza _
							 And operacion = "N" Then
							DiasExtra = 1
						End If

						concepto = mCONCEPTOS("52")
						' The extra 31st day is added before every day count below, so it raises
						' all five components.
						DiasNominales = DiasNominales + DiasExtra
						' Example: 15 nominal days with 2 DINCAP, 1 DIASM and 0 DIAST gives 12. If
						' DAUS is 3, DIASUS2 is 0 and DIASHT is also 12.
						Dim DiasVigentesP1 As Integer = DiasNominales - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
						Dim DiasVigentesP2 As Integer = DiasNominales - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
						Dim DiasVigentes_sinVac As Integer = DiasNominales - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
						Dim DIASHT As Integer = DiasNominales - DIASUS2 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
						Dim DIASHT2 As Integer = DiasNominales - DIASUS2 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

						' IIf evaluates both branches; here that only clamps each count to a
						' minimum of 0.
						DiasVigentesP1 = IIf(DiasVigentesP1 < 0, 0, DiasVigentesP1)
						DiasVigentesP2 = IIf(DiasVigentesP2 < 0, 0, DiasVigentesP2)
						DiasVigentes_sinVac = IIf(DiasVigentes_sinVac < 0, 0, DiasVigentes_sinVac)
						DIASHT = IIf(DIASHT < 0, 0, DIASHT)
						DIASHT2 = IIf(DIASHT2 < 0, 0, DIASHT2)

						' A captured value takes the first nonzero of Cap1, Cap2 and Cap3, else 0.
						' Only a Cap1 value is also added to "DNOM", which d_56_CreditoInfonavit
						' later reads as days. In this path "52A" is not touched.
						If concepto.Capturado Then
							If concepto.Cap1 <> 0 Then
								concepto.Total = concepto.Cap1
								mCONCEPTOS("DNOM").Total += concepto.Cap1
							ElseIf concepto.Cap2 <> 0 Then
								concepto.Total = concepto.Cap2
							ElseIf concepto.Cap3 <> 0 Then
								concepto.Total = concepto.Cap3
							Else
								concepto.Total = 0
							End If
						Else

							' The test uses SalarioMinimoDf whatever AplicaUma says. A wage at or
							' under it gives "52" a total of 0 and leaves "52A" unchanged.
							If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
								mCONCEPTOS("52").Total = 0
							Else


								Dim d_52_aguinaldo As Double 'dias_aguinaldo * (sueldo_diario / 365)
								Dim d_52_factorprev As Double 'factor de prevision social
								Dim d_52_sbc As Double 'trabajador.sbc
								Dim CPT As Double, PDT As Double, CRPT As Double, IVT As Double = 0R, CVT As Double = 0R
								Dim d_52_d_52_x As Double
								Dim d_52_d_52_y As Double
								Dim d_52_d_52_z As Double = 0R
								Dim d_52_d_52_aa As Double = 0R
								Dim d_52_d_52_bb As Double
								' CVST and IVST are Integer, so a fractional table value is
								' rounded by the conversion. They act as multiples of the base
								' unit that cap the wage used.
								Dim CVST As Integer = 0, IVST As Integer = 0

								d_52_aguinaldo = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365
								d_52_factorprev = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / DiasNominales
								d_52_sbc = mTRABAJADOR.SueldoIntegrado

								' The filter compares FECHA with the current time converted to
								' text, and sorting descending puts the most recent applicable row
								' first. With no row, every rate stays 0 and the total comes out
								' 0.
								Dim CUOTAS_PATRONAL() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

								If CUOTAS_PATRONAL.Length > 0 Then

									With CUOTAS_PATRONAL(0)
										' A DBNull column becomes 0, so that component contributes
										' nothing.
										CPT = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
										PDT = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
										CRPT = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
										IVT = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
										CVT = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
										CVST = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
										IVST = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
									End With
								End If
								' Only the part of the integrated wage above three base units is
								' charged. Example: wage 500, unit 100, CPT 1.1 and 12 days gives
								' (500 - 300) × 0.011 × 12 = 26.4. A wage under three units would
								' go negative, so it is clamped.
								d_52_d_52_x = ((d_52_sbc - uma_aux * 3) * (CPT / 100)) * DiasVigentesP1

								If d_52_d_52_x < 0 Then d_52_d_52_x = 0

								' The PDT and CRPT components apply their rates to the full
								' integrated wage with no cap.
								d_52_d_52_y = d_52_sbc * (PDT / 100) * DiasVigentesP2
								d_52_d_52_bb = d_52_sbc * (CRPT / 100) * DiasVigentes_sinVac

								' The wage base is capped at IVST units. Example: unit 100, IVST
								' 25 and wage 3000 uses 2500 per day; a wage of 2000 uses 2000.
								If (mTRABAJADOR.SueldoIntegrado >= IVST * uma_aux) Then
									d_52_d_52_z = (uma_aux * IVST * (IVT / 100)) * DIASHT
								Else
									d_52_d_52_z = ((mTRABAJADOR.SueldoIntegrado) * (IVT / 100)) * DIASHT
								End If

								' Same capping as above, with CVST and CVT over DIASHT2 days.
								If (mTRABAJADOR.SueldoIntegrado >= CVST * uma_aux) Then
									d_52_d_52_aa = (uma_aux * CVST * (CVT / 100)) * DIASHT2
								Else
									d_52_d_52_aa = ((mTRABAJADOR.SueldoIntegrado) * (CVT / 100)) * DIASHT2
								End If
								If d_52_d_52_x < 0 Then d_52_d_52_x = 0

								mCONCEPTOS("52").Total = d_52_d_52_x + d_52_d_52_y + d_52_d_52_bb + d_52_d_52_z + d_52_d_52_aa


								' "52A" holds only the two capped components, which are also part
								' of "52"'s total. d_52A_IMSS_CESENTIA_VEJEZ_ keeps this value
								' unless "52A" is captured.
								mCONCEPTOS("52A").Total = d_52_d_52_z + d_52_d_52_aa
							End If
						End If

					End With
				End With
			End With
		Catch ex As Exception
			MessageBox.Show("d_52_IMSS_ : " + ex.Message)

		End Try
	End Function

	''' <summary>
	''' A captured Cap1 replaces the value d_52_Imss stored. Exento and Gravado are zeroed in every
	''' case, so this concept never carries a taxable split.
	''' </summary>
	Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																						 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
																						 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_52A_IMSS_CESENTIA_VEJEZ_
		Try

			With mCONCEPTOS
				If .Item("52A").Capturado Then
					.Item("52A").Total = .Item("52A").Cap1
				End If
				.Item("52A").Exento = 0
				.Item("52A").Gravado = 0
			End With
		Catch ex As Exception
			MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " + ex.Message)
		End Try
	End Function

	''' <summary>
	''' Only Cap1 is used when captured; otherwise Total keeps its prior value. Exento and Gravado
	''' are always reset to 0.
	''' </summary>
	Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																	 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
																	 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_52D_DEVOLUCION_IMSS_
		Try

			With mCONCEPTOS
				If .Item("52D").Capturado Then
					.Item("52D").Total = .Item("52D").Cap1
				End If
				.Item("52D").Exento = 0
				.Item("52D").Gravado = 0
			End With
		Catch ex As Exception
			MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " + ex.Message)
		End Try
	End Function

	''' <summary>
	''' A captured Cap1 is written to both "53" and "45", so later readers of "45" see the captured
	''' amount. Otherwise "53" mirrors "45".
	''' </summary>
	Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																			 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_53_VALES_DESPENSA_
		Try

			With mCONCEPTOS
				Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
				Dim periodo As CLS_PERIODO = mPERIODO
				If .Item("53").Capturado Then
					.Item("53").Total = .Item("53").Cap1
					.Item("45").Total = .Item("53").Cap1
				Else
					.Item("53").Total = .Item("45").Total
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same captured-Cap1 pattern, with Exento and Gravado always zeroed.
	''' </summary>
	Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																						 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
																						 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_53A_CUOTA_SIND_EXTRAORD_
		Try

			With mCONCEPTOS
				If .Item("53A").Capturado Then
					.Item("53A").Total = .Item("53A").Cap1
				End If
				.Item("53A").Exento = 0
				.Item("53A").Gravado = 0
			End With
		Catch ex As Exception
			MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " + ex.Message)
		End Try
	End Function

	''' <summary>
	''' Changes Total only when captured, taking Cap1; the worker and period copies are not used.
	''' </summary>
	Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
													 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_53B_CUOTA_SINDICAL_DEFUNCION_
		Try

			With mCONCEPTOS
				Dim periodo As CLS_PERIODO = mPERIODO
				Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
				If .Item("53B").Capturado Then
					.Item("53B").Total = .Item("53B").Cap1
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " + ex.Message)
		End Try
	End Function

	''' <summary>
	''' Changes Total only when captured, taking Cap1.
	''' </summary>
	Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
								 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_53C_SEGURO_DEFUNCION_
		Try

			With mCONCEPTOS
				Dim periodo As CLS_PERIODO = mPERIODO
         Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
         If .Item("53C").Capturado Then
           .Item("53C").Total = .Item("53C").Cap1
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Without a capture the total is one thousandth of "53", e.g. 2000 gives 2. It therefore
	''' depends on d_53_VALES_DESPENSA_ having set "53" first.
	''' </summary>
	Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																			 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_53D_VALES_DESPENSA_
		Try

			With mCONCEPTOS
				Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
				Dim periodo As CLS_PERIODO = mPERIODO
				If .Item("53D").Capturado Then
					.Item("53D").Total = .Item("53D").Cap1
				Else
					.Item("53D").Total = .Item("53").Total * 0.001
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_53D_VALES_DESPENSA_ : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' "54" and "54A" always move together.
	''' </summary>
	Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
											ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_54_FONDO_AHORRO_
		Try
			With mCONCEPTOS
				Dim periodo As CLS_PERIODO = mPERIODO

				If .Item("54").Capturado Then

					' When captured with a Cap1 of 0, neither total is changed.
					If .Item("54").Cap1 <> 0 Then
						.Item("54").Total = .Item("54").Cap1
						.Item("54A").Total = .Item("54").Cap1
					End If
				Else
					' Both totals copy "42", and TipoNomina 6 then zeroes them.
					.Item("54").Total = .Item("42").Total
					.Item("54A").Total = .Item("42").Total
					If periodo.TipoNomina = 6 Then
						.Item("54").Total = 0
						.Item("54A").Total = 0
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
		End Try
	End Function

   ''' <summary>
   ''' Changes Total only when captured, taking Cap1.
   ''' </summary>
   Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_54D_ANTICIPO_FONDO_AHORRO_
     Try
       With mCONCEPTOS
         Dim periodo As CLS_PERIODO = mPERIODO
         Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
         If .Item("54D").Capturado Then
           .Item("54D").Total = .Item("54D").Cap1

         End If
       End With
     Catch ex As Exception
       MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " + ex.Message)
     End Try
   End Function

   ''' <summary>
   ''' Without a capture, the total comes from CLS_CONCEPTO.CalculaPensionAlimenticia. It receives
   ''' "PERC", the sum of "51", "51B" and "51C", "51A", "52", six zeros and "NOGR", so "52" must
   ''' already be computed.
   ''' </summary>
   Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																			 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_55_PENSION_ALIMENTICIA_
		Try
			Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
			With mCONCEPTOS
				Dim periodo As CLS_PERIODO = mPERIODO
				If .Item("55").Capturado Then
					.Item("55").Total = .Item("55").Cap1
				Else
					Dim total1 As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
           ' The worker's basic kardex is loaded just before the calculation call.
           trabajador.LoadKardexBasico()
           .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(trabajador.ClaveCompania, trabajador.Clave, periodo.TipoNomina, periodo.Clave, .Item("PERC").Total, total1, .Item("51A").Total,
                                                                .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
				End If

			End With

		Catch ex As Exception
			MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computes the "56" total from the worker's credit type and a count of discount days. That
	''' count is either a proportional figure reduced by absences or the period's paid-day totals.
	''' </summary>
	Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
										 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
										 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_56_CreditoInfonavit
		Dim valor As Double, concepto As CLS_CONCEPTO, uma_aux As Double, dias As Double
		Dim factor_bimestral As Double = 0.0
		Try
			With mPERIODO

				Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
				Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR

				' Workers with CategoriaFactor "C" use a fixed 30-day month; others use the real
				' length of the start month. The result is the divisor for credit type 2.
				dias = IIf(trabajador.CategoriaFactor.Trim() = "C", 30, DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month))

				'Si el periodo es quincenal, bimestral o mensual y es el último del mes y el trabajador tiene categoria de Confianza y la compañia paga prepago de IMSS a empleados de confianza
				'se deberá considerar el día 31 extra ya que no es considerado como dia nominal, en el calculo del credito infonavit
				Dim conciderarDia31Extra As Integer = 0
				' Same 31st-day test as in d_52_Imss, without the operacion check.
				If DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then conciderarDia31Extra = 1

				concepto = mCONCEPTOS("56")

				' A capture takes the first nonzero of Cap1, Cap2 and Cap3, else 0.
				If concepto.Capturado Then

					If concepto.Cap1 <> 0 Then
						concepto.Total = concepto.Cap1
					ElseIf concepto.Cap2 <> 0 Then
						concepto.Total = concepto.Cap2
					ElseIf concepto.Cap3 <> 0 Then
						concepto.Total = concepto.Cap3
					Else
						concepto.Total = 0
					End If

				Else
					'Si no se capturo el concepto manualmente, el programa debe determinar si existe "crédito vigente "

					'Para el tipo de movimiento infonavit pagado, no se inyecta concepto 56 (INFONAVIT), debido a que se inyecta en
					'tabla APOYOS>110
					If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
						concepto.Total = 0
					Else
						'SOLO SI TIENE CREDITO INFONAVIT. SI NO ES EL CASO EL CONCEPTO LLEVA CERO
						If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or
							mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
							Dim dias_descuento_infonavit As Double
							' Proportional mode starts from DiasCalculoInfonavit and subtracts one
							' day per matching row. Rows are absences of the listed types plus
							' incapacities of types I, M and T, dated from the credit start to the
							' period end. Example: 15 days with 2 absences and 1 incapacity gives
							' 12; the count never goes below 0.
							If mTRABAJADOR.InfonavitProporcional Then
								dias_descuento_infonavit = mTRABAJADOR.DiasCalculoInfonavit
								Dim filtro As String
								Dim TotalFaltas As Integer
								filtro = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Strings.Format(trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Strings.Format(.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
								Dim dtFALTAS() As DataRow = gdtFALTAS.Select(filtro)
								TotalFaltas = dtFALTAS.Length

								filtro = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim & "') and (FECHA>='" & Strings.Format(trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Strings.Format(.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
								Dim dtINCAPACIDADES() As DataRow = gdtINCAPACIDADES.Select(filtro)
								TotalFaltas += dtINCAPACIDADES.Length

								dias_descuento_infonavit -= TotalFaltas
								If dias_descuento_infonavit <= 0 Then dias_descuento_infonavit = 0
							Else
								' Otherwise the days are the "DNOM", "DVAC", "DIASC", "DPEND" and
								' "SEPD" totals plus the extra 31st day. A captured "52" can
								' therefore raise this count through "DNOM".
								dias_descuento_infonavit = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total +
																				 mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
								dias_descuento_infonavit += conciderarDia31Extra
							End If
							If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'FIJO
								' A PARTIR DE AQUI EMPEZAREMOS A CALCULAR EL CREDITO INFONAVIT CON EL PORCENTAJE YA SEA FIJO O PERSONALIZADO

								'	Porcentaje de descuento Infonavit = A
								'Sueldo integrado = B
								'Días pagados en el periodo correspondiente= C
								'Salario mínimo Zona = D
								Dim VALORCREDITO As Double
								' For credits granted on or before that date, the percentage comes
								' from the gdtDESCUENTOsINFONAVIT row whose range contains the
								' wage expressed in base units. With no matching row, VALORCREDITO
								' stays 0 and the total is 0.
								If Not Date.Compare(trabajador.FechaOtorgamiento, CDate("30/1/1998")) > 0 Then
									'OBTENER VALOR DE CREDITO DE LA BASE DE DATOS
									Dim uma_diario As Double
									uma_diario = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

									Dim salariot As Double = trabajador.SueldoIntegrado / uma_diario
									Dim filtrar As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & salariot & " AND Rango_superior >= " & salariot)
									If filtrar.Length > 0 Then
										' Only the values 20, 25 and 30 select a table column; any
										' other ValorCredito is used directly as the percentage.
										If trabajador.ValorCredito = 20 Then
											VALORCREDITO = filtrar(0)("20%")
										ElseIf trabajador.ValorCredito = 25 Then
											VALORCREDITO = filtrar(0)("25%")
										ElseIf trabajador.ValorCredito = 30 Then
											VALORCREDITO = filtrar(0)("30%")
										Else
											VALORCREDITO = mTRABAJADOR.ValorCredito
										End If
									End If
								Else
									VALORCREDITO = mTRABAJADOR.ValorCredito
								End If

								' The percentage applies to the integrated wage times the discount
								' days. Example: 20% on a 400 wage over 15 days gives 20 × 400 ×
								' 15 / 100 = 1200.
								concepto.Total = VALORCREDITO * (mTRABAJADOR.SueldoIntegrado * dias_descuento_infonavit) / 100
								valor = (mTRABAJADOR.SueldoIntegrado * dias * (VALORCREDITO / 100))


							ElseIf mTRABAJADOR.TipoCredito = 2 Then 'CUOTA FIJA
								'SE OBTIENE EL VALOR DEL CREDITO YA SEA FIJA PREDETERMINADA
								concepto.Total = mTRABAJADOR.ValorCredito / dias * dias_descuento_infonavit
								valor = mTRABAJADOR.ValorCredito
								valor = valor / 30 * dias
							ElseIf mTRABAJADOR.TipoCredito = 3 Then
								' The multiplier is FactorSubcidio when it is positive, otherwise
								' the UMA or minimum wage chosen by AplicaUma.
								If gPARAMS02.FactorSubcidio > 0 Then
									factor_bimestral = gPARAMS02.FactorSubcidio
									' The amount is doubled and prorated over the period's
									' Dias_Bim. Example: factor 100, ValorCredito 30, Dias_Bim 60
									' and 15 days gives 100 × 30 × 2 / 60 × 15 = 1500.
									concepto.Total = factor_bimestral * mTRABAJADOR.ValorCredito * 2 / .Dias_Bim * dias_descuento_infonavit
									valor = factor_bimestral * mTRABAJADOR.ValorCredito
									valor = valor / 30 * dias
								Else
									uma_aux = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
									concepto.Total = uma_aux * mTRABAJADOR.ValorCredito * 2 / .Dias_Bim * dias_descuento_infonavit
									valor = uma_aux * mTRABAJADOR.ValorCredito
									valor = valor / 30 * dias
								End If
							End If
						End If
					End If
				End If
			End With

		Catch ex As Exception
			MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
		End Try
	End Function

	''' <summary>
	''' Changes Total only when captured, taking Cap1.
	''' </summary>
	Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																			 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_56B_REEMBOLSO_INFONAVIT_
		Try

			With mCONCEPTOS
				Dim periodo As CLS_PERIODO = mPERIODO
				Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
				If .Item("56B").Capturado Then
					.Item("56B").Total = .Item("56B").Cap1
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " + ex.Message)
		End Try
	End Function

   ''' <summary>
   ''' Not gated by Capturado: the first nonzero of Cap1, Cap2 and Cap3 wins. When all three are 0,
   ''' Total is left unchanged rather than set to 0.
   ''' </summary>
   Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																			 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_56A_AJUSTE_INFONAVIT_
     Try

       With mCONCEPTOS
         If .Item("56A").Cap1 <> 0 Then
           .Item("56A").Total = .Item("56A").Cap1
         ElseIf .Item("56A").Cap2 <> 0 Then
           .Item("56A").Total = .Item("56A").Cap2
         ElseIf .Item("56A").Cap3 <> 0 Then
           .Item("56A").Total = .Item("56A").Cap3
         End If
       End With
     Catch ex As Exception
       MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
     End Try
   End Function

#End Region

End Class
