' Computes one worker's payroll concepts for one period, each method handling one concept code in
' the shared CLS_COLLECTION_CONCEPTOS. Each reads that concept's captured inputs (Capturado, Cap1,
' Cap2, Cap3) and the worker's SueldoDiario, then writes Total, Exento and Gravado. Most methods
' also add into accumulator concepts such as PGR1, EXEN and EX10 with +=, so those accumulators
' must start at zero for each calculation and each method must run once per pass. Exempt caps come
' from GetSalarioMinimo_ times 5 or 10, and p_10C_HORAS_EXTRAS_FIJAS_ reads the Exento already
' stored on concepts 10, 17 and 18, so it depends on those being computed first. Errors are caught
' per method and only shown in a message box.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_COMUN
Imports LORVAVEX.ESPIRIT.MOD_ENCRIPTA
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_CALCULOS
'------------------------------------------------------------
Imports Microsoft.VisualBasic
Imports System.Data
Partial Public Class CLS_TORRELIX
  Implements I_FORMULARIO
#Region "FUNCIONES Y PROCEDIMIENTOS"

#Region "IMPORTA TIEMPO EXTRA"

	''' <summary>
	''' Pays captured units Cap1 at SueldoDiario / 7, doubled, then splits the amount into exempt
	''' and taxable parts against a cap of five minimum wages shared with concepts 10, 17 and 18.
	''' Nothing is written to Total or the accumulators when 10C is not captured.
	''' </summary>
	Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPOEXTRA_COLLECTION)
		Try
			Dim Pvtr_Periodo As CLS_PERIODO
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim LimiteImss As Double
      Dim SMdf As Double
			Pvtr_Periodo = mPERIODO
			mCNTs = mCONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			If mCNTs.Item("10C").Capturado Then
        ' Example: Cap1 = 3 and SueldoDiario = 700 give 3 × 100 × 2 = 600.
        mCNTs.Item("10C").Total = mCNTs.Item("10C").Cap1 * (mTRBJ.SueldoDiario / 7) * 2
        mCNTs.Item("10C").Exento = 0
        mCNTs.Item("10C").Gravado = 0
        SMdf = GetSalarioMinimo_(mTRBJ, mPERIODO)
        ' With a minimum wage of 200 the cap is 1000.
        LimiteImss = SMdf * 5
        If mCNTs.Item("10C").Total <> 0 Then
          ' A worker earning at or below the minimum wage gets the whole amount exempt, with no
          ' cap and no check against the other concepts.
          If mTRABAJADOR.SueldoDiario <= SMdf Then
            mCNTs.Item("10C").Exento = mCNTs.Item("10C").Total
            mCNTs.Item("10C").Gravado = 0
          Else
            ' Half of the total is exempt up to the cap: a total of 600 gives 300 exempt and 300
            ' taxable; a total of 2400 has a half of 1200, over a cap of 1000, so 1000 is exempt
            ' and 1400 taxable.
            If mCNTs.Item("10C").Total / 2 <= LimiteImss Then
              mCNTs.Item("10C").Exento = mCNTs.Item("10C").Total / 2
              mCNTs.Item("10C").Gravado = mCNTs.Item("10C").Total / 2
            Else
              mCNTs.Item("10C").Exento = LimiteImss
              mCNTs.Item("10C").Gravado = mCNTs.Item("10C").Total - LimiteImss
            End If
            Dim SumTotExt As Double
            ' Reads the Exento values already set on this collection, so the result depends on
            ' what 10, 17 and 18 hold at the time of the call.
            SumTotExt = mCNTs.Item("10").Exento + mCNTs.Item("17").Exento + mCNTs.Item("18").Exento
            ' The test is strictly greater, so a sum exactly equal to the cap leaves 10C's exempt
            ' part in place.
            If SumTotExt > LimiteImss Then
              ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
              mCNTs.Item("10C").Exento = 0
              mCNTs.Item("10C").Gravado = mCNTs.Item("10C").Total
            End If
          End If
          ' Added rather than assigned, so EX10 and EXEN collect exempt parts from several
          ' concepts; this runs only when Total is nonzero.
          mCNTs.Item("EX10").Total += mCNTs.Item("10C").Exento
          mCNTs.Item("EXEN").Total += mCNTs.Item("10C").Exento
        End If
			End If
		Catch ex As Exception
			' The exception is swallowed after the message; fields already written keep their new
			' values and the caller is not told of the failure.
			MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
		End Try
	End Function

#End Region

#Region "COMPENSACIONES"

	''' <summary>
	''' Takes the captured amount Cap1 as the total; when not captured, Total keeps its existing
	''' value. Either way the total goes into PGR1 and is fully taxable.
	''' </summary>
	Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			mCNTs = mCONCEPTOS
			If mCNTs.Item("12").Capturado Then
				mCNTs.Item("12").Total = mCNTs.Item("12").Cap1
			End If
			mCNTs.Item("PGR1").Total += mCNTs.Item("12").Total
      mCNTs.Item("12").Exento = 0
			mCNTs.Item("12").Gravado = mCNTs.Item("12").Total - mCNTs.Item("12").Exento
		Catch ex As Exception
			MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Resets concept 13 to zero and then, only for the five listed company keys, either takes a
	''' captured amount or computes 13% of the daily wage per accrued day, capped by ten minimum
	''' wages, for workers flagged COMP_EJECUTIVA. The cap uses gPARAMS02.SalarioMinimoDf rather
	''' than GetSalarioMinimo_. Unlike concept 12 and most others here, the result is not added to
	''' PGR1.
	''' </summary>
	Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPOEXTRA As CLS_TIEMPOEXTRA_COLLECTION)
		Try
			Dim Pvtr_Periodo As CLS_PERIODO
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim dRows() As DataRow
			Dim TodProv As Double = 0
			Dim TodYSala As Double = 0

			Dim DiasDevengados As Double
			Dim SMn As Double = gPARAMS02.SalarioMinimoDf
			Dim TDAgui As Double
      Dim TopeAgui As Double
      Dim MontoAguinaldo As Double
      Dim DIASPERIODO As Integer
      Dim CompEjecutivo As Boolean = False

			Pvtr_Periodo = mPERIODO
			DIASPERIODO = Pvtr_Periodo.Dias
      mCNTs = mCONCEPTOS
      MontoAguinaldo = 0
      ' Clearing Total first makes every path that sets nothing, including the Exit Function
      ' exclusions and other companies, end with 0.
      mCNTs.Item("13").Total = MontoAguinaldo
      ' For other companies Exento and Gravado are left untouched as well.
      If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then
          '//////////////////////////////////////////////
          '//  INICIA COMPENSACION EJECUTIVA
          '//////////////////////////////////////////////
          If mCONCEPTOS.Item("13").Capturado Then
            ' Branch choice: captured with Cap1 nonzero uses Cap1 as the amount; captured with
            ' Cap1 zero computes only if Cap3 is 1, otherwise stays 0; not captured always goes to
            ' the computation.
            If mCONCEPTOS.Item("13").Cap1 <> 0 Then
              mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
              MontoAguinaldo = mCONCEPTOS.Item("13").Total
            Else
              If mCONCEPTOS.Item("13").Cap3 = 1 Then
                    CompEjecutivo = True
							Else
              MontoAguinaldo = 0
              mCONCEPTOS.Item("13").Total = MontoAguinaldo
							End If
						End If
      Else
            CompEjecutivo = True
					End If

          If CompEjecutivo Then
            ' Only the first row matching the trimmed worker key is read; no row, or a DBNull
            ' flag, means False and the amount stays 0.
            dRows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
            'Un valor de verdadero / falso para cada trabajador
            CompEjecutivo = False
						If dRows.Length > 0 Then
							CompEjecutivo = IIf(Not IsDBNull(dRows(0)("COMP_EJECUTIVA")), dRows(0)("COMP_EJECUTIVA"), False)
						End If
            If CompEjecutivo Then
              ' The lists (spaces removed) and codes are wrapped in commas so that only whole codes
              ' match, and a blank code matches nothing. Exiting here leaves Total at 0 and skips
              ' the Exento and Gravado updates.
              If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
              If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
              DiasDevengados = mConceptos.Item("DVIG").Total + mConceptos.Item("DVAC").Total + mConceptos.Item("SEPD").Total

              TodProv = mConceptos.Item("DVAC").Total + mConceptos.Item("DIASC").Total + mConceptos.Item("DPEND").Total
              TodYSala = mConceptos.Item("DAUS").Total

              ' Accrued days come to DVIG + DVAC + DIASC + DPEND - DAUS, plus DIASO below, floored
              ' at 0.
              DiasDevengados = mConceptos.Item("DVIG").Total + TodProv - TodYSala

              DiasDevengados += mConceptos.Item("DIASO").Total
              If DiasDevengados <= 0 Then DiasDevengados = 0
              TDAgui = 0.13
              ' The cap per day reduces to SMn × 10 × 0.13: with SMn = 200 it is 260 a day, so 15
              ' days cap at 3900. A SueldoDiario of 3000 gives 3000 × 0.13 × 15 = 5850, cut to
              ' 3900; a SueldoDiario of 1000 gives 1950, under the cap.
              TopeAgui = (SMn * 10) * 30 * 0.13 / 30
              TopeAgui = TopeAgui * DiasDevengados
              MontoAguinaldo = mTRABAJADOR.SueldoDiario * 0.13 * DiasDevengados
              If MontoAguinaldo > TopeAgui Then
                MontoAguinaldo = TopeAgui
              End If
              ' The computed amount is kept in cap2 as well as Total.
              mConceptos.Item("13").cap2 = MontoAguinaldo
              mConceptos.Item("13").Total = MontoAguinaldo
            End If
          End If
          ' The whole amount is taxable, on both the captured and computed paths.
          mCNTs.Item("13").Exento = 0
          mCNTs.Item("13").Gravado = MontoAguinaldo
      End If

		Catch ex As Exception
			MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Same steps as concept 12: captured Cap1 becomes the total, otherwise the existing total
	''' stands, and all of it goes to PGR1 as taxable.
	''' </summary>
	Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			mCNTs = mCONCEPTOS
			If mCNTs.Item("13A").Capturado Then
				mCNTs.Item("13A").Total = mCNTs.Item("13A").Cap1
			End If
			mCNTs.Item("PGR1").Total += mCNTs.Item("13A").Total
			mCNTs.Item("13A").Exento = 0
			mCNTs.Item("13A").Gravado = mCNTs.Item("13A").Total - mCNTs.Item("13A").Exento
		Catch ex As Exception
			MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
		End Try
	End Function

	Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			mCNTs = mCONCEPTOS
			' Unlike 12 and 13A this tests Cap1 rather than Capturado, so a zero Cap1 leaves the
			' existing Total in place even when captured.
			If mCNTs.Item("14").Cap1 <> 0 Then
				mCNTs.Item("14").Total = mCNTs.Item("14").Cap1
			End If
			mCNTs.Item("PGR1").Total += mCNTs.Item("14").Total

			mCNTs.Item("14").Exento = 0
			mCNTs.Item("14").Gravado = mCNTs.Item("14").Total - mCNTs.Item("14").Exento
		Catch ex As Exception
			MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Pays Cap1 days at twice SueldoDiario plus the flat amount in Cap2: Cap1 = 2, SueldoDiario =
	''' 500 and Cap2 = 100 give 2000 + 100 = 2100. Either branch yields Cap1 × SueldoDiario × 2,
	''' which is 0 when Cap1 is 0.
	''' </summary>
	Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			mCNTs = mCONCEPTOS
			If mCNTs.Item("15").Capturado Then
        If mCNTs.Item("15").Cap1 <> 0 Then
				    mCNTs.Item("15").Total = mCNTs.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
        Else
          mCNTs.Item("15").Total = 0
        End If
			Else
          mCNTs.Item("15").Total = mCNTs.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)

			End If
			mCNTs.Item("15").Total += mCNTs.Item("15").Cap2
			mCNTs.Item("PGR1").Total += mCNTs.Item("15").Total

			mCNTs.Item("15").Exento = 0
			mCNTs.Item("15").Gravado = mCNTs.Item("15").Total - mCNTs.Item("15").Exento
		Catch ex As Exception
			MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' When captured, Cap1 is a day count paid at SueldoDiario and Cap2 an amount used only when
	''' Cap1 is 0; when not captured Total keeps its existing value. The amount is fully exempt and
	''' is not added to PGR1.
	''' </summary>
	Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			mCNTs = mCONCEPTOS

			If mCNTs.Item("16").Capturado Then
        If mCNTs.Item("16").Cap1 <> 0 Then
          mCNTs.Item("16").Total = mCNTs.Item("16").Cap1 * mTRBJ.SueldoDiario

        Else
          mCNTs.Item("16").Total = mCNTs.Item("16").Cap2
				End If
      End If
      mCNTs.Item("16").Exento = mCNTs.Item("16").Total
      mCNTs.Item("16").Gravado = 0

		Catch ex As Exception
			MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Cap1 replaces Total only when captured, while Cap2 is added in every case, on top of
	''' whatever Total already holds; the result goes to PGR1 and is fully taxable.
	''' p_16B_COMPENSACION_TEMPORAL_ and p_17B_FESTIVO_SINDICAL_ follow the same steps for their own
	''' codes.
	''' </summary>
	Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			mCNTs = mCONCEPTOS
      If mCNTs.Item("16A").Capturado Then
        mCNTs.Item("16A").Total = mCNTs.Item("16A").Cap1
      End If
      mCNTs.Item("16A").Total += mCNTs.Item("16A").Cap2
			mCNTs.Item("PGR1").Total += mCNTs.Item("16A").Total

			mCNTs.Item("16A").Exento = 0
			mCNTs.Item("16A").Gravado = mCNTs.Item("16A").Total - mCNTs.Item("16A").Exento
		Catch ex As Exception
			MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
		End Try
	End Function

	Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			mCNTs = mCONCEPTOS
      If mCNTs.Item("16B").Capturado Then
        mCNTs.Item("16B").Total = mCNTs.Item("16B").Cap1
      End If
      mCNTs.Item("16B").Total += mCNTs.Item("16B").Cap2
			mCNTs.Item("PGR1").Total += mCNTs.Item("16B").Total

			mCNTs.Item("16B").Exento = 0
			mCNTs.Item("16B").Gravado = mCNTs.Item("16B").Total - mCNTs.Item("16B").Exento
		Catch ex As Exception
			MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
		End Try
	End Function

	Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			mCNTs = mCONCEPTOS
      If mCNTs.Item("17B").Capturado Then
        mCNTs.Item("17B").Total = mCNTs.Item("17B").Cap1
      End If
      mCNTs.Item("17B").Total += mCNTs.Item("17B").Cap2
			mCNTs.Item("PGR1").Total += mCNTs.Item("17B").Total

			mCNTs.Item("17B").Exento = 0
			mCNTs.Item("17B").Gravado = mCNTs.Item("17B").Total - mCNTs.Item("17B").Exento
		Catch ex As Exception
			MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Computed on every call without checking Capturado: Cap1 days at twice SueldoDiario plus
	''' Cap2. Half the total is exempt, capped at five minimum wages when Cap1 is under 2 and ten
	''' otherwise.
	''' </summary>
	Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim Pvtr_Periodo As CLS_PERIODO
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			mCNTs = mCONCEPTOS

			Dim SalMin As Double

			Pvtr_Periodo = mPERIODO
			SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
			mCNTs.Item("17").Total = mCNTs.Item("17").Cap1 * mTRBJ.SueldoDiario * 2
			mCNTs.Item("17").Total += mCNTs.Item("17").Cap2

			mCNTs.Item("PGR1").Total += mCNTs.Item("17").Total

			' Example with a minimum wage of 200: Cap1 = 1 and SueldoDiario = 600 give 1200, half
			' 600 under the 1000 cap, so 600 exempt and 600 taxable; Cap1 = 3 and SueldoDiario =
			' 1000 give 6000, half 3000 over the 2000 cap, so 2000 exempt and 4000 taxable.
			mCNTs.Item("17").Exento = 0
			' se paga al 200%  (triple) es decir el normal + 2 extras 
			If mCNTs.Item("17").Cap1 < 2 Then
        If mCNTs.Item("17").Total / 2 > SalMin * 5 Then
          mCNTs.Item("17").Exento = SalMin * 5
        Else
          mCNTs.Item("17").Exento = mCNTs.Item("17").Total / 2
        End If

      Else
        If mCNTs.Item("17").Total / 2 > SalMin * 10 Then
          mCNTs.Item("17").Exento = SalMin * 10
        Else
          mCNTs.Item("17").Exento = mCNTs.Item("17").Total / 2
        End If
      End If
			' Assigned, not added, replacing any earlier EX17 value; this method does not touch
			' EXEN, while 17's Exento is read by p_10C_HORAS_EXTRAS_FIJAS_ for the shared cap.
			mCNTs.Item("EX17").Total = mCNTs.Item("17").Exento
			mCNTs.Item("17").Gravado = mCNTs.Item("17").Total - mCNTs.Item("17").Exento

		Catch ex As Exception
			MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same formula and caps as concept 17, writing its exempt part to EX18; Cap1 = 2 already takes
	''' the ten-minimum-wage cap.
	''' </summary>
	Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim Pvtr_Periodo As CLS_PERIODO
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			mCNTs = mCONCEPTOS

			Dim SalMin As Double

			Pvtr_Periodo = mPERIODO

			SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
			mCNTs.Item("18").Total = mCNTs.Item("18").Cap1 * mTRBJ.SueldoDiario * 2
			mCNTs.Item("18").Total += mCNTs.Item("18").Cap2
			mCNTs.Item("PGR1").Total += mCNTs.Item("18").Total

			mCNTs.Item("18").Exento = 0

			If mCNTs.Item("18").Cap1 < 2 Then
        If mCNTs.Item("18").Total / 2 > SalMin * 5 Then
          mCNTs.Item("18").Exento = SalMin * 5
        Else
          mCNTs.Item("18").Exento = mCNTs.Item("18").Total / 2
        End If
      Else
        If mCNTs.Item("18").Total / 2 > SalMin * 10 Then
          mCNTs.Item("18").Exento = SalMin * 10
        Else
          mCNTs.Item("18").Exento = mCNTs.Item("18").Total / 2
        End If
      End If
			mCNTs.Item("EX18").Total = mCNTs.Item("18").Exento

      mCNTs.Item("18").Gravado = mCNTs.Item("18").Total - mCNTs.Item("18").Exento
		Catch ex As Exception
			MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
		End Try
	End Function

  ''' <summary>
  ''' Runs only when DVIG minus DAUS is nonzero and concept 19 has some capture. One branch is
  ''' chosen in priority order: Cap3 nonzero uses Cap3 as the rate on Cap2 days; else Cap2 nonzero
  ''' uses gPARAMS02.PrimaDominical on Cap2 days; else Cap1 nonzero uses that same rate on Cap1 days
  ''' after the exclusion checks. In each, the exempt part is one minimum wage per day counted, and
  ''' only the taxable excess goes to PGR1, not the full total.
  ''' </summary>
  Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			mCNTs = mCONCEPTOS
			Dim SalMin As Double, PdvT As Double
			Dim Pvtr_Periodo As CLS_PERIODO
			Pvtr_Periodo = mPERIODO
			PdvT = mCNTs.Item("DVIG").Total - mCNTs.Item("DAUS").Total

			If PdvT <> 0 Then
				If mCNTs.Item("19").Cap1 <> 0 Or mCNTs.Item("19").Cap2 <> 0 Or mCNTs.Item("19").Cap3 <> 0 Or  mCNTs.Item("19").Capturado Then
					'------------------------------------------------------------- APLICA EN DOMINGO
          If mCNTs.Item("19").Cap3 <> 0 Then
            ' Example: Cap2 = 2, SueldoDiario = 400 and Cap3 = 0.25 give 200; with a minimum wage
            ' of 200 the cap is 400, so all 200 is exempt.
            mCNTs.Item("19").Total = mCNTs.Item("19").Cap2 * mTRBJ.SueldoDiario * mCNTs.Item("19").Cap3
            SalMin = GetSalarioMinimo_(mTRBJ, mPERIODO)
            If mCNTs.Item("19").Total > SalMin * mCNTs.Item("19").Cap2 Then
              mCNTs.Item("EX19").Total = SalMin * mCNTs.Item("19").Cap2
              mCNTs.Item("PGR1").Total += mCNTs.Item("19").Total - SalMin * mCNTs.Item("19").Cap2
              mCNTs.Item("19").Exento = SalMin * mCNTs.Item("19").Cap2
              mCNTs.Item("19").Gravado = mCNTs.Item("19").Total - mCNTs.Item("19").Exento
            Else
              mCNTs.Item("EX19").Total = mCNTs.Item("19").Total
              mCNTs.Item("19").Exento = mCNTs.Item("19").Total
              mCNTs.Item("19").Gravado = mCNTs.Item("19").Total - mCNTs.Item("19").Exento
            End If
          Else

            '[[============ cuando le marcas a un trabajador que se le pague la prima dominical el 50% de prima dominical en 1 ó 0 ===========]] 16-Jul-2013
            If mCNTs.Item("19").Cap2 <> 0 Then
                mCNTs.Item("19").Total = mCNTs.Item("19").Cap2 * mTRBJ.SueldoDiario * gPARAMS02.PrimaDominical
                SalMin = GetSalarioMinimo_(mTRBJ, mPERIODO)
                ' Example with PrimaDominical = 0.25: Cap2 = 4 and SueldoDiario = 1000 give 1000;
                ' the cap is 200 × 4 = 800, so 800 is exempt, 200 taxable and 200 added to PGR1.
                If mCNTs.Item("19").Total > SalMin * mCNTs.Item("19").Cap2 Then
                  mCNTs.Item("EX19").Total = SalMin * mCNTs.Item("19").Cap2
                  mCNTs.Item("PGR1").Total += mCNTs.Item("19").Total - SalMin * mCNTs.Item("19").Cap2
                  mCNTs.Item("19").Exento = SalMin * mCNTs.Item("19").Cap2
                  mCNTs.Item("19").Gravado = mCNTs.Item("19").Total - mCNTs.Item("19").Exento
                Else
                  mCNTs.Item("EX19").Total = mCNTs.Item("19").Total
                  mCNTs.Item("19").Exento = mCNTs.Item("19").Total
                  mCNTs.Item("19").Gravado = mCNTs.Item("19").Total - mCNTs.Item("19").Exento
                End If
              Else
                '[[======================================================================================================================]]

                If mCNTs.Item("19").Cap1 <> 0 Then
                    ' NO se calcula el 50% dominical para los trabajadores excluidos por tipo, departamento o puesto
                    If mTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                    ' Lists (spaces removed) and codes are both wrapped in commas, so only whole
                    ' codes match, the first and last entries included, and a blank code matches
                    ' nothing.
                    If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                    If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                    ' A worker whose first or second rest day is DOMINGO gets nothing from this
                    ' branch; like the exclusions above, the exit also skips the EXEN update at
                    ' the end.
                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        Exit Function

                    End If

                    mCNTs.Item("19").Total = mCNTs.Item("19").Cap1 * mTRBJ.SueldoDiario * gPARAMS02.PrimaDominical
                    SalMin = GetSalarioMinimo_(mTRBJ, mPERIODO)
                    If mCNTs.Item("19").Total > SalMin * mCNTs.Item("19").Cap1 Then
                      mCNTs.Item("EX19").Total = SalMin * mCNTs.Item("19").Cap1
                      mCNTs.Item("PGR1").Total += mCNTs.Item("19").Total - SalMin * mCNTs.Item("19").Cap1
                      mCNTs.Item("19").Exento = SalMin * mCNTs.Item("19").Cap1
                      mCNTs.Item("19").Gravado = mCNTs.Item("19").Total - mCNTs.Item("19").Exento
                    Else
                      mCNTs.Item("EX19").Total = mCNTs.Item("19").Total
                      mCNTs.Item("19").Exento = mCNTs.Item("19").Total
                      mCNTs.Item("19").Gravado = mCNTs.Item("19").Total - mCNTs.Item("19").Exento
                    End If
                End If
					End If
          End If
				End If
			End If

      ' Runs after any branch and also when none applied, in which case whatever EX19 already
      ' holds is added; EXEN is accumulated, not assigned.
      mCNTs.Item("EXEN").Total += mCNTs.Item("EX19").Total

		Catch ex As Exception
      MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' When captured, Cap1 days are paid at SueldoDiario and copied into DVAC.Cap1, or the amount
	''' in Cap2 is used when Cap1 is 0. When not captured, a positive DVAC total is paid instead and
	''' written back to Cap1: 6 days at 500 give 3000. The total goes to PGR1 and is fully taxable.
	''' </summary>
	Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCNTs As CLS_COLLECTION_CONCEPTOS
			Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
			mCNTs = mCONCEPTOS
      If mCNTs.Item("20").Capturado Then
        If mCNTs.Item("20").Cap1 <> 0 Then
          mCNTs.Item("20").Total = mCNTs.Item("20").Cap1 * mTRBJ.SueldoDiario
          mCNTs.Item("DVAC").Cap1 = mCNTs.Item("20").Cap1
        Else
          mCNTs.Item("20").Total = mCNTs.Item("20").Cap2
        End If
      Else
				If mCNTs.Item("DVAC").Total > 0 Then
          mCNTs.Item("20").Total = mTRBJ.SueldoDiario * mCNTs.Item("DVAC").Total
          mCNTs.Item("20").Cap1 = mCNTs.Item("DVAC").Total
				End If
			End If
			mCNTs.Item("PGR1").Total += mCNTs.Item("20").Total
			mCNTs.Item("20").Exento = 0
			mCNTs.Item("20").Gravado = mCNTs.Item("20").Total - mCNTs.Item("20").Exento
		Catch ex As Exception
			MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
		End Try
  End Function

  ''' <summary>
  ''' Computes the vacation share earned on the period's days: the vacation days for the worker's
  ''' type and seniority, divided by 365, give a daily rate that is stored in Cap1 of both 21 and
  ''' 20A and applied to DNOM + DPEND days plus a possible extra day. Example: 12 vacation days give
  ''' 12 / 365 ≈ 0.03288; over 15 days that is 0.4932, times a SueldoDiario of 500 ≈ 246.58. With no
  ''' matching row the rate and total are 0.
  ''' </summary>
  Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCNTs As CLS_COLLECTION_CONCEPTOS
      Dim mTRBJ As CLS_TRABAJADORc = mTRABAJADOR
      Dim DiasXPrima As Integer
      mCNTs = mCONCEPTOS
      Dim Pvtr_Periodo As CLS_PERIODO
      Dim dRows() As DataRow
      Dim AniosT As Integer
      Dim Dias_Vacas As Integer
      Dim PorcentPrimaVacas As Double
      Dim PorcentvacasAProporcion As Double
      Dim DiasFes As Integer
      Pvtr_Periodo = mPERIODO
      ' DiasXPrima is the day count of the month holding the period's start date.
      DiasXPrima = System.DateTime.DaysInMonth(CInt(Year(Pvtr_Periodo.FechaInicial)), Month(Pvtr_Periodo.FechaInicial))
      DiasFes = 0

      ' The extra day applies only in a 31-day month, for a category starting with Q in the period
      ' marked IsMesFin, to worker types starting with C, when gPARAMS02.PagoConfianza is set.
      If DiasXPrima = 31 And Mid(Pvtr_Periodo.Categoria, 1, 1) = "Q" And Pvtr_Periodo.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
        DiasFes = 1
      End If

      ' Completed years at the period end, plus 1: a hire in December and a period ending the next
      ' January give 1.
      AniosT = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
      ' Only the first matching row is used; the seniority is passed as a quoted value.
      dRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AniosT & "'")
      Dias_Vacas = 0
      PorcentPrimaVacas = 0
      PorcentvacasAProporcion = 0

      If dRows.Length > 0 Then
        Dias_Vacas = dRows(0)("dias_vacaciones")
        PorcentPrimaVacas = dRows(0)("porcentaje_prima")
        PorcentvacasAProporcion = (Dias_Vacas / 365)
      End If

      mCNTs.Item("21").Cap1 = PorcentvacasAProporcion
      ' Concept 21 receives the rate and is marked captured even when the rate is 0.
      mCNTs.Item("21").Capturado = True

        mCNTs.Item("20A").Cap1 = PorcentvacasAProporcion
        mCNTs.Item("20A").Total = (PorcentvacasAProporcion * (mCNTs.Item("DNOM").Total + mCNTs.Item("DPEND").Total + DiasFes)) * mTRBJ.SueldoDiario

        ' The whole amount is taxable and, unlike concept 20, is not added to PGR1.
        mCNTs.Item("20A").Exento = 0
        mCNTs.Item("20A").Gravado = mCNTs.Item("20A").Total
    Catch ex As Exception
      MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
    End Try
  End Function

#End Region

#End Region
End Class
