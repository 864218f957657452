' Computes payroll perception concepts for one worker and one period by reading and writing
' entries of a shared concept collection keyed by short codes. Each function takes its concept's
' captured inputs (Capturado, Cap1, Cap2, Cap3), derives Total, and then splits it into Exento and
' Gravado. Most functions also add taxable amounts to the running "PGR1" total, and some add
' exempt amounts to "EX.." and "EXEN" totals. Several functions read totals that other code left
' on the collection, such as "DVIG", "DAUS", "DVAC", "DNOM" and the exempt parts of "10", "17" and
' "18", so the order of calls decides which values they see. Each function catches its own errors
' and shows them in a message box, which can leave a concept partly updated.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_BELVOTRA
	Implements I_FORMULARIO

#Region "PERCEPCIONES"
	''' <summary>
	''' Prices concept "10C" from its captured count and then splits it. Workers earning no more
	''' than the minimum wage get the whole amount exempt. Everyone else gets half exempt, capped at
	''' five minimum wages. The exempt part is then accumulated into "EX10" and "EXEN".
	''' </summary>
	Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)


        Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mSalarioMinimo As Double
        Dim mTotalHorasExtras As Double
        Dim SalarioMinimoD As Double

        Try
            Dim vPeriodo As CLS_PERIODO = mPERIODO
            VCONCEPTOS = mCONCEPTOS

            With mTRABAJADOR


            End With


            With VCONCEPTOS("10C")
                If .Capturado Then
                    ' Cap1 is multiplied by one seventh of the daily wage and then doubled. For
                    ' example, Cap1 = 3 with SueldoDiario = 700 gives 3 × 100 × 2 = 600.
                    .Total = .Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    ' Exento and Gravado are reset before the split, so a zero Total leaves both
                    ' at zero and skips the accumulator updates below.
                    .Exento = 0
                    .Gravado = 0

                    ' The minimum wage comes from GetSalarioMinimo_ for this worker and period.
                    ' The exempt ceiling is five times that value.
                    mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, vPeriodo)
                    SalarioMinimoD = mSalarioMinimo * 5  'P'Maximo 5 SmgV

                    If .Total <> 0 Then
                        ' When the daily wage does not exceed the minimum, the whole Total is
                        ' exempt and the five-minimum ceiling is not applied.
                        If mTRABAJADOR.SueldoDiario <= mSalarioMinimo Then 'Sueldo Menor o igual al SMGV
                            .Exento = .Total
                            .Gravado = 0
                        Else
                            ' With a minimum of 200 the ceiling is 1000. A Total of 600 halves to
                            ' 300, which is under the ceiling, so the split is 300 exempt and 300
                            ' taxable. A Total of 3000 halves to 1500, which is over the ceiling,
                            ' so the split is 1000 exempt and 2000 taxable.
                            If (.Total) / 2 <= SalarioMinimoD Then ' P'El 50% de las P'extras es el D'exento
                                .Exento = .Total / 2
                                .Gravado = .Total / 2
                            Else  ' P'El 50% de las P'extras Supera a 5 salarios D'a es Exento
                                .Exento = SalarioMinimoD        'Se le Paga al Trabajador Hasta 5 Smdv
                                .Gravado = .Total - SalarioMinimoD
                            End If

                            ' Sums the exempt amounts already stored on concepts "10", "17" and
                            ' "18" as they stand at call time. Their own functions must have run
                            ' first for this check to include them.
                            mTotalHorasExtras = VCONCEPTOS("10").Exento + VCONCEPTOS("17").Exento + VCONCEPTOS("18").Exento
                            If mTotalHorasExtras > SalarioMinimoD Then
                                .Exento = SalarioMinimoD - mTotalHorasExtras
                            End If
                        End If

                        ' The exempt part is added with += rather than assigned, so running this
                        ' function twice in one calculation adds it twice to "EX10" and "EXEN".
                        With VCONCEPTOS("EX10")
                            .Total += VCONCEPTOS("10C").Exento    ' Este Monto se Resta al Total de Exento  Salarios Minimos
                        End With

                        With VCONCEPTOS("EXEN")
                            .Total += VCONCEPTOS("10C").Exento    ' Este Monto se Resta al Total de Exento  Salarios Minimos
                        End With


                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Cap1 replaces Total; otherwise whatever Total already held is kept. The whole
    ''' amount is taxable and is added to "PGR1".
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim VTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
        Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            VTRABAJADOR = mTRABAJADOR
            VCONCEPTOS = mCONCEPTOS

            If VCONCEPTOS("12").Capturado Then
                VCONCEPTOS("12").Total = VCONCEPTOS("12").Cap1
            End If

            ' The full Total goes into "PGR1" before the split. Because Exento is fixed at zero,
            ' this equals Gravado.
            VCONCEPTOS("PGR1").Total += VCONCEPTOS("12").Total ' P'P1 P'Percepciones Gravadas

            VCONCEPTOS("12").Exento = 0
            VCONCEPTOS("12").Gravado = VCONCEPTOS("12").Total - VCONCEPTOS("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs only for company keys "001" to "005". A captured nonzero Cap1 is used as the amount. A
    ''' captured Cap3 of 1, or no capture at all, triggers a calculation for workers flagged in the
    ''' extra-data table. Any other captured case yields zero.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim DVIG As Double
        Dim DVAC As Double = 0.0
        Dim DAUS As Double = 0.0
        Dim PAGA As Boolean = False

        'VARIABLES CONCEPTOS
        Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DPCO As Integer

        'SALARIOS MINIMOS VIGENTES
        Dim SMGDF As Double
        Dim SEDF As Double

        Dim Dp As Double

        Dim vPeriodo As CLS_PERIODO = mPERIODO
        Dim vTrabajador As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc = mTRABAJADOR

        Try

            VCONCEPTOS = mCONCEPTOS
            SMGDF = gPARAMS02.SalarioMinimoDf
            DPCO = vPeriodo.Dias
            SEDF = 0
            ' Total starts at zero, so workers of other companies, and workers who leave through
            ' the early exits, end with zero on "13".
            VCONCEPTOS("13").Total = SEDF

            ' Only the five listed company keys reach the code below. Other workers keep the zero
            ' Total, and their Exento and Gravado are not touched here.
            Select Case vTrabajador.ClaveCompania.Trim
                Case "001", "002", "003", "004", "005"
                    If mCONCEPTOS("13").Capturado Then
                        If mCONCEPTOS("13").Cap1 <> 0 Then
                            mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                            SEDF = mCONCEPTOS("13").Total
                        ElseIf mCONCEPTOS("13").Cap3 = 1 Then
                            PAGA = True
                        Else
                            SEDF = 0
                            mCONCEPTOS("13").Total = SEDF
                        End If
                    Else
                        PAGA = True
                    End If

                    If PAGA Then
                        ' Finds the worker's row in gdtDATOsEXTRAS by key. Single quotes are
                        ' doubled so that a quote in the key cannot break the filter expression.
                        Dim regsT As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & vTrabajador.Clave.Trim.Replace("'", "''") & "'")
                        Dim COMP_EJECUTIVA As Boolean = False
                        If regsT.Length > 0 Then
                            ' A missing row or a DBNull flag both leave COMP_EJECUTIVA as False,
                            ' so no amount is calculated.
                            COMP_EJECUTIVA = IIf(Not IsDBNull(regsT(0)("COMP_EJECUTIVA")), regsT(0)("COMP_EJECUTIVA"), False)
                        End If

                        If COMP_EJECUTIVA Then

                            ' InStr does a plain substring search of the parameter string with no
                            ' delimiters, so a department or position key that appears anywhere
                            ' inside the list exits the function. Total then stays at zero and
                            ' Exento and Gravado stay unchanged.
                            If InStr(gPARAMS02.NoPagaFondoDepto, vTrabajador.ClaveDepartamento.Trim, CompareMethod.Binary) <> 0 Then
                                Exit Function
                            ElseIf InStr(gPARAMS02.NoPagaFondoPuesto, vTrabajador.ClavePuesto.Trim, CompareMethod.Binary) <> 0 Then
                                Exit Function
                            End If

                            'verificar que no tenga faltas
                            DVIG = VCONCEPTOS("DVIG").Total + VCONCEPTOS("DVAC").Total + VCONCEPTOS("SEPD").Total
                            DVAC = VCONCEPTOS("DVAC").Total + VCONCEPTOS("DIASC").Total + VCONCEPTOS("DPEND").Total
                            DAUS = VCONCEPTOS("DAUS").Total
                            ' The effective days are DVIG + DVAC + DIASC + DPEND − DAUS + DIASO.
                            ' For example, DVIG 15, DVAC 2 and DAUS 1, with the rest zero, gives
                            ' 16.
                            DVIG = VCONCEPTOS("DVIG").Total + DVAC - DAUS
                            DVIG = DVIG + VCONCEPTOS("DIASO").Total

                            ' Negative day counts are floored at zero, so heavy absences yield a
                            ' zero amount rather than a negative one.
                            If DVIG <= 0 Then
                                DVIG = 0
                            End If

                            Dp = 0.13
                            ' The ceiling simplifies to SMGDF × 1.3 × DVIG. With SMGDF = 200 and
                            ' 16 days it is 200 × 1.3 × 16 = 4160.
                            Dim TOTAL_PERCEPCION As Double = SMGDF * 10 * 30 * 0.13 / 30 * DVIG


                            ' The amount is 13% of the daily wage per day. With a wage of 2500 and
                            ' 16 days it is 5200, which exceeds 4160 and is cut to 4160.
                            SEDF = vTrabajador.SueldoDiario * 0.13 * DVIG

                            If SEDF > TOTAL_PERCEPCION Then
                                SEDF = TOTAL_PERCEPCION
                            End If

                            ' The computed amount is kept in Cap2 as well as in Total.
                            mCONCEPTOS("13").Cap2 = SEDF
                            mCONCEPTOS("13").Total = SEDF
                        End If

                    End If

                    ' For these companies the amount is fully taxable. Gravado takes SEDF, which
                    ' is the captured Cap1, the computed amount, or zero. Unlike "12", nothing is
                    ' added to "PGR1" here.
                    mCONCEPTOS("13").Exento = 0
                    mCONCEPTOS("13").Gravado = SEDF
            End Select

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as "12": a captured Cap1 becomes Total, the full amount is added to "PGR1", and
    ''' all of it is taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim VTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
        Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            VTRABAJADOR = mTRABAJADOR
            VCONCEPTOS = mCONCEPTOS

            If VCONCEPTOS("13A").Capturado Then
                VCONCEPTOS("13A").Total = VCONCEPTOS("13A").Cap1
            End If

            VCONCEPTOS("PGR1").Total += VCONCEPTOS("13A").Total ' P'P1 P'Percepciones Gravadas

            VCONCEPTOS("13A").Exento = 0
            VCONCEPTOS("13A").Gravado = VCONCEPTOS("13A").Total - VCONCEPTOS("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses Cap1 whenever it is nonzero, without checking Capturado. A zero Cap1 keeps the existing
    ''' Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim VTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
        Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            VTRABAJADOR = mTRABAJADOR
            VCONCEPTOS = mCONCEPTOS

            If VCONCEPTOS("14").Cap1 <> 0 Then
                VCONCEPTOS("14").Total = VCONCEPTOS("14").Cap1
            End If

            VCONCEPTOS("PGR1").Total += VCONCEPTOS("14").Total ' P'P1 P'Percepciones Gravadas

            VCONCEPTOS("14").Exento = 0
            VCONCEPTOS("14").Gravado = VCONCEPTOS("14").Total - VCONCEPTOS("14").Exento

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try

    End Function

	''' <summary>
	''' Total is Cap1 times twice the daily wage, plus Cap2. Both branches give the same product,
	''' since a captured zero Cap1 gives zero either way. For example, Cap1 = 1, wage 500 and Cap2 =
	''' 200 gives 1200, all taxable and added to "PGR1".
	''' </summary>
	Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		
		Try
			
			vCONCEPTOS = mCONCEPTOS
			
			If vCONCEPTOS("15").Capturado Then
				If vCONCEPTOS("15").Cap1 <> 0 Then
					vCONCEPTOS("15").Total = vCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
				Else
					vCONCEPTOS("15").Total = 0
				End If
			Else
                vCONCEPTOS("15").Total = vCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
			End If
			
			' Cap2 is added in every case, so it works as a fixed amount on top of the day-based
			' part.
			vCONCEPTOS("15").Total += vCONCEPTOS("15").Cap2
			
			vCONCEPTOS("PGR1").Total += vCONCEPTOS("15").Total
			
			vCONCEPTOS("15").Exento = 0
			vCONCEPTOS("15").Gravado = vCONCEPTOS("15").Total - vCONCEPTOS("15").Exento
			
		Catch ex As Exception
			MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
		End Try
		
	End Function

    ''' <summary>
    ''' When captured, Total is Cap1 days times the daily wage, or Cap2 as a plain amount when Cap1
    ''' is zero. The result is fully exempt and is not added to "PGR1" or "EXEN".
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vTrabajador As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            vTrabajador = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS

            With vCONCEPTOS("16")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * vTrabajador.SueldoDiario)
                    Else
                        .Total = .Cap2
                    End If
                End If

            End With

            vCONCEPTOS("16").Exento = vCONCEPTOS("16").Total
            vCONCEPTOS("16").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total, and then Cap2 is always added. For example, Cap1 = 1000 and
    ''' Cap2 = 250 give 1250. When not captured, Cap2 is added to whatever Total already held. The
    ''' result is fully taxable and goes into "PGR1".
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim VTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
        Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            VTRABAJADOR = mTRABAJADOR
            VCONCEPTOS = mCONCEPTOS

            If VCONCEPTOS("16A").Capturado Then
                VCONCEPTOS("16A").Total = VCONCEPTOS("16A").Cap1
            End If


            VCONCEPTOS("16A").Total += VCONCEPTOS("16A").Cap2


            VCONCEPTOS("PGR1").Total += VCONCEPTOS("16A").Total ' P'P1 P'Percepciones Gravadas

            VCONCEPTOS("16A").Exento = 0
            VCONCEPTOS("16A").Gravado = VCONCEPTOS("16A").Total - VCONCEPTOS("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same rule as "16A", applied to "16B": captured Cap1 plus Cap2, fully taxable, added to
    ''' "PGR1".
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim VTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
        Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            VTRABAJADOR = mTRABAJADOR
            VCONCEPTOS = mCONCEPTOS

            If VCONCEPTOS("16B").Capturado Then
                VCONCEPTOS("16B").Total = VCONCEPTOS("16B").Cap1
            End If


            VCONCEPTOS("16B").Total += VCONCEPTOS("16B").Cap2


            VCONCEPTOS("PGR1").Total += VCONCEPTOS("16B").Total ' P'P1 P'Percepciones Gravadas

            VCONCEPTOS("16B").Exento = 0
            VCONCEPTOS("16B").Gravado = VCONCEPTOS("16B").Total - VCONCEPTOS("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as "16A", applied to "17B": captured Cap1 plus Cap2, fully taxable, added to
    ''' "PGR1".
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim VTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
        Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            VTRABAJADOR = mTRABAJADOR
            VCONCEPTOS = mCONCEPTOS

            If VCONCEPTOS("17B").Capturado Then
                VCONCEPTOS("17B").Total = VCONCEPTOS("17B").Cap1
            End If


            VCONCEPTOS("17B").Total += VCONCEPTOS("17B").Cap2


            VCONCEPTOS("PGR1").Total += VCONCEPTOS("17B").Total ' P'P1 P'Percepciones Gravadas

            VCONCEPTOS("17B").Exento = 0
            VCONCEPTOS("17B").Gravado = VCONCEPTOS("17B").Total - VCONCEPTOS("17B").Exento

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function

	''' <summary>
	''' Total is Cap1 times twice the daily wage, plus Cap2, and the whole of it is added to "PGR1"
	''' even though part is later exempt. Half the Total is exempt, capped at five minimum wages
	''' when Cap1 is below 2 and at ten otherwise.
	''' </summary>
	Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim salMin As Double
		Dim VTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
		Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		
		Try
			VTRABAJADOR = mTRABAJADOR
			VCONCEPTOS = mCONCEPTOS

            salMin = GetSalarioMinimo_(VTRABAJADOR, mPERIODO)
			
			VCONCEPTOS("17").Total = (VCONCEPTOS("17").Cap1 * VTRABAJADOR.SueldoDiario * 2) + (VCONCEPTOS("17").Cap2)
			
			
			VCONCEPTOS("PGR1").Total += VCONCEPTOS("17").Total ' PPercepciones Gravadas
			
			VCONCEPTOS("17").Exento = 0
			
			' With a minimum of 200 and a wage of 800: Cap1 = 1 gives a Total of 1600, half 800,
			' under the cap of 1000, so 800 is exempt. Cap1 = 3 gives 4800, half 2400, over the
			' cap of 2000, so 2000 is exempt.
			If VCONCEPTOS("17").Cap1 < 2 Then
				If (VCONCEPTOS("17").Total / 2) > (salMin * 5) Then
					VCONCEPTOS("17").Exento = salMin * 5
				Else
					VCONCEPTOS("17").Exento = VCONCEPTOS("17").Total / 2
				End If
			Else
				If (VCONCEPTOS("17").Total / 2) > (salMin * 10) Then
					VCONCEPTOS("17").Exento = salMin * 10 
				Else
					VCONCEPTOS("17").Exento = VCONCEPTOS("17").Total / 2
				End If
			End If
			
			' "EX17" is assigned rather than accumulated, so a recalculation overwrites it. "EXEN"
			' is not updated here.
			VCONCEPTOS("EX17").Total = VCONCEPTOS("17").Exento
			
			VCONCEPTOS("17").Gravado = VCONCEPTOS("17").Total - VCONCEPTOS("17").Exento
			
		Catch ex As Exception
			MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
		End Try
		
	End Function

    ''' <summary>
    ''' Same rule as concept "17", applied to "18". Total is Cap1 × wage × 2 + Cap2, the full amount
    ''' goes into "PGR1", and half is exempt, capped at five or ten minimum wages depending on
    ''' whether Cap1 is below 2.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim salMin As Double
        Dim VTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
        Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            VTRABAJADOR = mTRABAJADOR
            VCONCEPTOS = mCONCEPTOS

            salMin = GetSalarioMinimo_(VTRABAJADOR, mPERIODO)

            VCONCEPTOS("18").Total = (VCONCEPTOS("18").Cap1 * VTRABAJADOR.SueldoDiario * 2) + (VCONCEPTOS("18").Cap2)

            VCONCEPTOS("PGR1").Total += VCONCEPTOS("18").Total ' P'P1 P'Percepciones Gravadas


            VCONCEPTOS("18").Exento = 0

            If VCONCEPTOS("18").Cap1 < 2 Then
                If (VCONCEPTOS("18").Total / 2) > (salMin * 5) Then
                    VCONCEPTOS("18").Exento = salMin * 5
                Else
                    VCONCEPTOS("18").Exento = VCONCEPTOS("18").Total / 2
                End If
            Else
                If (VCONCEPTOS("18").Total / 2) > (salMin * 10) Then
                    VCONCEPTOS("18").Exento = salMin * 10
                Else
                    VCONCEPTOS("18").Exento = VCONCEPTOS("18").Total / 2
                End If
            End If

            ' Assigned rather than accumulated. p_10C_HORAS_EXTRAS_FIJAS_ later reads the exempt
            ' value from concept "18" itself.
            VCONCEPTOS("EX18").Total = VCONCEPTOS("18").Exento

            VCONCEPTOS("18").Gravado = VCONCEPTOS("18").Total - VCONCEPTOS("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

	''' <summary>
	''' Works only when DVIG − DAUS is nonzero. Precedence is: a nonzero Cap3 is the rate applied to
	''' Cap2 days; otherwise a nonzero Cap2 gives the days at gPARAMS02.PrimaDominical; otherwise
	''' Cap1 gives the days at that rate, subject to exclusions. The exempt part is capped at the
	''' minimum wage times the days, and only the excess is added to "PGR1".
	''' </summary>
	Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		
		Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS
		Dim vTrabajador As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
		
		Dim mDvig As Double
		Dim mSalarioMinimo As Double
		
		Try
			
			vTrabajador = mTRABAJADOR
			VCONCEPTOS = mCONCEPTOS
			
			mDvig = (VCONCEPTOS("DVIG").Total - VCONCEPTOS("DAUS").Total)
			
			If mDvig <> 0 Then
			
				' Capturado alone, with all three Cap values at zero, passes this test, but no
				' branch below matches, so "19" is left as it was.
				If VCONCEPTOS("19").Cap1 <> 0 Or VCONCEPTOS("19").Cap2 <> 0 Or VCONCEPTOS("19").Cap3 <> 0 Or VCONCEPTOS("19").Capturado Then
					
					If VCONCEPTOS("19").Cap3 <> 0 Then
						
						VCONCEPTOS("19").Total = (VCONCEPTOS("19").Cap2 * vTrabajador.SueldoDiario) * VCONCEPTOS("19").Cap3
						
						mSalarioMinimo = GetSalarioMinimo_(vTrabajador, mPERIODO)
						
						' With Cap2 = 2, a wage of 600 and a rate of 0.25, the Total is 300
						' against a cap of 2 × 200 = 400, so all of it is exempt. With a wage of
						' 2000 the Total is 1000, so 400 is exempt and 600 is taxable and added to
						' "PGR1".
						If VCONCEPTOS("19").Total > (mSalarioMinimo * VCONCEPTOS("19").Cap2) Then
							
							VCONCEPTOS("EX19").Total = (mSalarioMinimo * VCONCEPTOS("19").Cap2)
							VCONCEPTOS("PGR1").Total += (VCONCEPTOS("19").Total - (mSalarioMinimo * VCONCEPTOS("19").Cap2))
							VCONCEPTOS("19").Exento = (mSalarioMinimo * VCONCEPTOS("19").Cap2)
							VCONCEPTOS("19").Gravado = (VCONCEPTOS("19").Total - VCONCEPTOS("19").Exento)
							
						Else
							VCONCEPTOS("EX19").Total = VCONCEPTOS("19").Total
							VCONCEPTOS("19").Exento = VCONCEPTOS("19").Total
							VCONCEPTOS("19").Gravado = (VCONCEPTOS("19").Total - VCONCEPTOS("19").Exento)
						End If
						
					ElseIf VCONCEPTOS("19").Cap2 <> 0 Then
						
						VCONCEPTOS("19").Total = (VCONCEPTOS("19").Cap2 * vTrabajador.SueldoDiario) * gPARAMS02.PrimaDominical
						
						mSalarioMinimo = GetSalarioMinimo_(vTrabajador, mPERIODO)
						
						If VCONCEPTOS("19").Total > (mSalarioMinimo * VCONCEPTOS("19").Cap2) Then
							
							VCONCEPTOS("EX19").Total = (mSalarioMinimo * VCONCEPTOS("19").Cap2)
							VCONCEPTOS("PGR1").Total += (VCONCEPTOS("19").Total - (mSalarioMinimo * VCONCEPTOS("19").Cap2))
							VCONCEPTOS("19").Exento = (mSalarioMinimo * VCONCEPTOS("19").Cap2)
							VCONCEPTOS("19").Gravado = (VCONCEPTOS("19").Total - VCONCEPTOS("19").Exento)
							
						Else
							VCONCEPTOS("EX19").Total = VCONCEPTOS("19").Total
							VCONCEPTOS("19").Exento = VCONCEPTOS("19").Total
							VCONCEPTOS("19").Gravado = (VCONCEPTOS("19").Total - VCONCEPTOS("19").Exento)
						End If
						
					ElseIf VCONCEPTOS("19").Cap1 <> 0 Then

	                    ' The key is wrapped in commas before the search, so the parameter lists
	                    ' must carry leading and trailing commas, as in ",A,B,", for an entry to
	                    ' match. Every Exit Function here also skips the "EXEN" update at the end.
	                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, ("," & vTrabajador.TipoTrabajador.Trim & ","), CompareMethod.Binary) <> 0 Then
	                        Exit Function
	                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, ("," & vTrabajador.ClaveDepartamento.Trim & ","), CompareMethod.Binary) <> 0 Then
	                        Exit Function
	                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, ("," & vTrabajador.ClavePuesto.Trim & ","), CompareMethod.Binary) <> 0 Then
	                        Exit Function
	                    ElseIf vTrabajador.Descanso1.Trim = "DOMINGO" Or vTrabajador.Descanso2.Trim = "DOMINGO" Then
	                        Exit Function
	                    Else

	                        VCONCEPTOS("19").Total = (VCONCEPTOS("19").Cap1 * vTrabajador.SueldoDiario) * gPARAMS02.PrimaDominical

	                        mSalarioMinimo = GetSalarioMinimo_(vTrabajador, mPERIODO)

	                        If VCONCEPTOS("19").Total > (mSalarioMinimo * VCONCEPTOS("19").Cap1) Then

	                            VCONCEPTOS("EX19").Total = (mSalarioMinimo * VCONCEPTOS("19").Cap1)
	                            VCONCEPTOS("PGR1").Total += (VCONCEPTOS("19").Total - (mSalarioMinimo * VCONCEPTOS("19").Cap1))
	                            VCONCEPTOS("19").Exento = (mSalarioMinimo * VCONCEPTOS("19").Cap1)
	                            VCONCEPTOS("19").Gravado = (VCONCEPTOS("19").Total - VCONCEPTOS("19").Exento)

	                        Else
	                            VCONCEPTOS("EX19").Total = VCONCEPTOS("19").Total
	                            VCONCEPTOS("19").Exento = VCONCEPTOS("19").Total
	                            VCONCEPTOS("19").Gravado = (VCONCEPTOS("19").Total - VCONCEPTOS("19").Exento)
	                        End If

	                    End If

	                End If
				End If
			
			End If
			
			' Reached on every path except the early exits. When no branch set "EX19", whatever it
			' already held is added to "EXEN" again.
			VCONCEPTOS("EXEN").Total += VCONCEPTOS("EX19").Total
			
		Catch ex As Exception
			MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
		End Try
		
	End Function

    ''' <summary>
    ''' When captured, Cap1 days times the daily wage gives Total and the days are copied into
    ''' "DVAC".Cap1, or Cap2 is used as a plain amount when Cap1 is zero. When not captured,
    ''' positive "DVAC" days are paid, so 3 days at 500 gives 1500, and the days are recorded in
    ''' Cap1. The result is fully taxable and added to "PGR1".
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim VTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc
        Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try
            VTRABAJADOR = mTRABAJADOR
            VCONCEPTOS = mCONCEPTOS

            'PAGO DE VACACIONES DE DIAS QUE YA SON
            If VCONCEPTOS("20").Capturado Then
                If VCONCEPTOS("20").Cap1 <> 0 Then
                    VCONCEPTOS("20").Total = VCONCEPTOS("20").Cap1 * VTRABAJADOR.SueldoDiario
                    VCONCEPTOS("DVAC").Cap1 = VCONCEPTOS("20").Cap1
                Else
                    VCONCEPTOS("20").Total = VCONCEPTOS("20").Cap2
                End If
            Else
                If VCONCEPTOS("DVAC").Total > 0 Then
                    VCONCEPTOS("20").Total = VTRABAJADOR.SueldoDiario * VCONCEPTOS("DVAC").Total
                    VCONCEPTOS("20").Cap1 = VCONCEPTOS("DVAC").Total
                End If
            End If

            VCONCEPTOS("PGR1").Total += VCONCEPTOS("20").Total ' Percepciones Gravadas
            VCONCEPTOS("20").Exento = 0
            VCONCEPTOS("20").Gravado = VCONCEPTOS("20").Total - VCONCEPTOS("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Builds a daily vacation factor from the integration table (vacation days / 365) and applies
    ''' it to the payroll days plus pending days. One extra day is added in a specific month-end
    ''' case. The same factor is written into concept "21".
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim antiguedad As Integer, VCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Dias_24_31 As Integer

        Try
            VCONCEPTOS = mCONCEPTOS


            Dim vPeriodo As CLS_PERIODO = mPERIODO
            Dim vTrabajador As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc = mTRABAJADOR


            ' Counts the days in the month of the period's start date. This is used only to detect
            ' 31-day months.
            Dim Dias_Q_Dia As Integer = Date.DaysInMonth(Year(vPeriodo.FechaInicial), Month(vPeriodo.FechaInicial))


            Dias_24_31 = 0
            ' The extra day applies only when every condition holds: a 31-day month, a category
            ' starting with "Q", a month-end period, a worker type starting with "C", and
            ' PagoConfianza enabled.
            If Dias_Q_Dia = 31 And Mid(vPeriodo.Categoria, 1, 1) = "Q" And vPeriodo.IsMesFin And Mid(vTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                Dias_24_31 = 1
            End If

            ' Seniority counts completed years. Hiring in December with a period ending the
            ' following January gives 0 + 1 = 1.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Matches on worker type and seniority, with single quotes in the type doubled.
            ' Seniority is compared as quoted text in the filter.
            Dim regIntegracion As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")

            Dim Vdias_vacaciones As Integer = 0
            Dim VPorcentaje_Prima As Double = 0
            Dim Vfact_diario As Double = 0

            ' When no row matches, the factor stays at 0, so "20A" and "21".Cap1 both end at zero.
            If regIntegracion.Length > 0 Then
                Vdias_vacaciones = regIntegracion(0)("dias_vacaciones")
                VPorcentaje_Prima = regIntegracion(0)("porcentaje_prima")
                Vfact_diario = Vdias_vacaciones / 365
            End If

            ' Writes the factor into concept "21" and marks it captured, so any code reading "21"
            ' after this call sees this factor.
            VCONCEPTOS("21").Cap1 = Vfact_diario
            VCONCEPTOS("21").Capturado = True

            VCONCEPTOS("20A").Cap1 = Vfact_diario
            ' With 12 vacation days the factor is 12/365. Then 15 payroll days plus 0 pending plus
            ' 1 extra day at a wage of 500 gives 16 × 500 × 12 / 365 ≈ 263.01, all taxable. Unlike
            ' "20", this amount is not added to "PGR1".
            VCONCEPTOS("20A").Total = Vfact_diario * (VCONCEPTOS("DNOM").Total + VCONCEPTOS("DPEND").Total + Dias_24_31) * vTrabajador.SueldoDiario

            VCONCEPTOS("20A").Exento = 0
            VCONCEPTOS("20A").Gravado = VCONCEPTOS("20A").Total


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
#End Region

End Class
