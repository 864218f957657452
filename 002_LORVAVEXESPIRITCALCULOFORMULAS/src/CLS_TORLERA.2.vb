' Computes payroll concept amounts for one worker and one pay period. Each method writes Total,
' Exento and Gravado into entries of a shared concepts collection, keyed by code strings. Inputs
' are the captured values (Capturado, Cap1, Cap2), the worker's SueldoDiario and the global
' parameters in gPARAMS02. Many methods add their Total into the "PGR1" entry with +=, so PGR1 is
' a running sum and running a method twice counts it twice. Call order matters: p_10C reads Exento
' from "10", "17" and "18", p_20 reads "DVAC", and p_20A reads "DNOM" and "DPEND", so those
' entries must already hold their values. Exceptions are shown in a message box rather than
' rethrown, which can leave the collection partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.PROCESO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DSCalculos.DTSCALCULOSTableAdapters

Partial Public Class CLS_TORLERA
   Implements I_FORMULARIO

   ''' <summary>
   ''' Splits double pay for Dias days into exempt and taxed parts. Returns Resultado(0) total, (1)
   ''' exempt, (2) taxed and (3) the new accumulated exempt amount. When Dias is zero or negative it
   ''' returns all zeros; after an exception it returns Nothing, because the function falls through
   ''' past the Catch.
   ''' </summary>
   Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim prd As CLS_PERIODO
      Dim MontoCompara As Double, TopeExento As Double
      Dim Resultado(4) As Double
      Try
         TRABAJADOR = mTRABAJADOR
         prd = mPERIODO
         If Dias > 0 Then
            ' The ExentoUMA flag chooses the daily reference amount: UMA_Diario when True,
            ' SalarioMinimoDf otherwise.
            MontoCompara = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Rounds a partial day up to a whole day: Dias 2.5 gives Fix 2 plus 1, so 3; Dias 3
            ' stays 3.
            nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
            ' The cap is five times the reference per counted day; a reference of 100 with 3 days
            ' gives 1500.
            TopeExento = MontoCompara * 5 * nExentos
            ' Double pay: SueldoDiario 400 over 2.5 days gives 2000.
            Resultado(0) = TRABAJADOR.SueldoDiario * 2 * Dias
            ' A worker at or below SalarioMinimoDf has the whole amount exempt, even when
            ' ExentoUMA picked UMA_Diario for the cap. Resultado(2) stays 0 here unless the
            ' accumulated check below recomputes it.
            If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
               Resultado(1) = Resultado(0)
               Resultado(3) = Resultado(0)
            Else
               ' Otherwise half is exempt, up to the cap: 2000 / 2 = 1000 is within 1500, so 1000
               ' is exempt and 1000 taxed.
               If Resultado(0) / 2 <= TopeExento Then
                  Resultado(1) = Resultado(0) / 2
                  Resultado(2) = Resultado(0) / 2
                  Resultado(3) = Resultado(0) / 2
               Else
                  Resultado(1) = TopeExento
                  Resultado(2) = Resultado(0) - TopeExento
                  Resultado(3) = TopeExento
               End If
            End If
            ' The cap also bounds exempt amounts already accumulated in AcumEx. With AcumEx 800
            ' plus 1000 over 1500, exempt becomes 700, taxed 1300 and accumulated 1500; exempt is
            ' floored at 0 when AcumEx already exceeds the cap.
            If AcumEx + Resultado(3) > TopeExento Then
               Resultado(1) = TopeExento - AcumEx
               If Resultado(1) < 0 Then Resultado(1) = 0
               Resultado(2) = Resultado(0) - Resultado(1)
               Resultado(3) = TopeExento
            Else
               ' Within the cap, the new exempt amount simply adds to the accumulated total.
               Resultado(3) = AcumEx + Resultado(3)
            End If
         End If
         Return Resultado
      Catch ex As Exception
         MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
      End Try
   End Function

   '10  PROVISIONAL DE HR EXTRAS
   '10A PROVISIONAL DE HR EXTRAS DOBLES/20 pagar despues
   '10C  EXTRAS FIJAS
   '12 COMPENSACION SALARIO
   '13 COMPENSACION MONTO COMPLETO
   '13A COMPENSACION MONTO PARCIAL
   Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.P_10A_HORASDOBLES

      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Try

         COLCONCEPTOS = mCONCEPTOS

         ' A captured value replaces Total with Cap1; otherwise Total keeps whatever it already
         ' held.
         If COLCONCEPTOS("10A").Capturado Then COLCONCEPTOS("10A").Total = COLCONCEPTOS("10A").Cap1
         With COLCONCEPTOS
            ' Adds this Total to the running PGR1 sum; the whole amount is then taxed.
            COLCONCEPTOS("PGR1").Total += COLCONCEPTOS("10A").Total
            COLCONCEPTOS("10A").Exento = 0
            COLCONCEPTOS("10A").Gravado = COLCONCEPTOS("10A").Total - COLCONCEPTOS("10A").Exento
         End With

      Catch ex As Exception
         MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
      End Try

   End Function
   ''' <summary>
   ''' Fixed overtime: Cap1 times one seventh of the daily salary, doubled. Nothing changes unless
   ''' the concept is captured.
   ''' </summary>
   Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.P_10C_HORAS_EXTRAS_FIJAS_
      '10C  EXTRAS FIJAS

      Dim prd As CLS_PERIODO
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Try
         COLCONCEPTOS = mCONCEPTOS
         prd = mPERIODO
         TRABAJADOR = mTRABAJADOR

         If COLCONCEPTOS("10C").Capturado Then
            ' Example: Cap1 3 with SueldoDiario 700 gives 3 × 100 × 2 = 600.
            COLCONCEPTOS("10C").Total = COLCONCEPTOS("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7) * 2
            COLCONCEPTOS("10C").Exento = 0

            COLCONCEPTOS("10C").Gravado = 0
            ' AplicaUma must equal the string "SI" to use UMA_Diario; the cap is five times the
            ' chosen daily amount.
            Dim MontoCompara As Double = IIf(COLCONCEPTOS("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim HorasExtrasExentas As Double = MontoCompara * 5

            If COLCONCEPTOS("10C").Total <> 0 Then
               Dim Acumexentas As Double

               ' A worker at or below the reference has everything exempt, and that branch skips
               ' the shared-cap check below.
               If TRABAJADOR.SueldoDiario <= MontoCompara Then
                  COLCONCEPTOS("10C").Exento = COLCONCEPTOS("10C").Total
                  COLCONCEPTOS("10C").Gravado = 0
               Else

                  ' Half is exempt, up to the cap: with a reference of 100 the cap is 500, and a
                  ' total of 600 gives 300 exempt and 300 taxed.
                  If COLCONCEPTOS("10C").Total / 2 <= HorasExtrasExentas Then
                     COLCONCEPTOS("10C").Exento = COLCONCEPTOS("10C").Total / 2
                     COLCONCEPTOS("10C").Gravado = COLCONCEPTOS("10C").Total / 2
                  Else
                     COLCONCEPTOS("10C").Exento = HorasExtrasExentas
                     COLCONCEPTOS("10C").Gravado = COLCONCEPTOS("10C").Total - HorasExtrasExentas
                  End If
                  ' Exempt amounts already set on "10", "17" and "18" share the same cap. With 400
                  ' already used, 400 + 300 exceeds 500, so exempt drops to 100 and taxed rises to
                  ' 500.
                  Acumexentas = COLCONCEPTOS("10").Exento + COLCONCEPTOS("17").Exento + COLCONCEPTOS("18").Exento
                  If Acumexentas + COLCONCEPTOS("10C").Exento > HorasExtrasExentas Then
                     COLCONCEPTOS("10C").Exento = Math.Max(HorasExtrasExentas - Acumexentas, 0)
                     COLCONCEPTOS("10C").Gravado = COLCONCEPTOS("10C").Total - COLCONCEPTOS("10C").Exento
                  End If
               End If
               ' The exempt part is added, not assigned, to EX10 and EXEN, and only when Total is
               ' nonzero.
               COLCONCEPTOS("EX10").Total += COLCONCEPTOS("10C").Exento
               COLCONCEPTOS("EXEN").Total += COLCONCEPTOS("10C").Exento
            End If

         End If

      Catch ex As Exception
         MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Compensation taken as entered: a captured Cap1 becomes Total, Total is added to PGR1, and the
   ''' whole amount is taxed.
   ''' </summary>
   Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_12_COMPENSACION_SALARIO_
      Dim TRABAJADOR As CLS_TRABAJADORc

      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Try
         TRABAJADOR = mTRABAJADOR
         COLCONCEPTOS = mCONCEPTOS
         If COLCONCEPTOS("12").Capturado Then COLCONCEPTOS("12").Total = COLCONCEPTOS("12").Cap1
         COLCONCEPTOS("PGR1").Total += COLCONCEPTOS("12").Total
         COLCONCEPTOS("12").Exento = 0
         COLCONCEPTOS("12").Gravado = COLCONCEPTOS("12").Total - COLCONCEPTOS("12").Exento

      Catch ex As Exception
         MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' When captured, Cap1 replaces Total only if it is nonzero; a captured zero keeps the existing
   ''' Total. Nothing is added to PGR1, and the amount is fully taxed.
   ''' </summary>
   Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.P_13_COMPENSACION_EJECUTIVA_
      Dim prd As CLS_PERIODO
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Try
         prd = mPERIODO
         TRABAJADOR = mTRABAJADOR
         COLCONCEPTOS = mCONCEPTOS

         If mCONCEPTOS("13").Capturado Then If mCONCEPTOS("13").Cap1 <> 0 Then mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
         COLCONCEPTOS("13").Exento = 0
         COLCONCEPTOS("13").Gravado = COLCONCEPTOS("13").Total
      Catch ex As Exception
         MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Same pattern as p_12: a captured Cap1 becomes Total, Total is added to PGR1, and the whole
   ''' amount is taxed.
   ''' </summary>
   Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_13A_COMPENSACION_EJECUTIVA_
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS

      Try
         TRABAJADOR = mTRABAJADOR
         COLCONCEPTOS = mCONCEPTOS

         If COLCONCEPTOS("13A").Capturado Then COLCONCEPTOS("13A").Total = COLCONCEPTOS("13A").Cap1
         COLCONCEPTOS("PGR1").Total += COLCONCEPTOS("13A").Total

         COLCONCEPTOS("13A").Exento = 0
         COLCONCEPTOS("13A").Gravado = COLCONCEPTOS("13A").Total - COLCONCEPTOS("13A").Exento
      Catch ex As Exception
         MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
      End Try
   End Function
   Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_14_COMPENSACION_RENTA_
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS

      Try
         TRABAJADOR = mTRABAJADOR
         COLCONCEPTOS = mCONCEPTOS
         ' No Capturado check here: any nonzero Cap1 overrides Total, while a zero Cap1 keeps the
         ' prior Total.
         If COLCONCEPTOS("14").Cap1 <> 0 Then COLCONCEPTOS("14").Total = COLCONCEPTOS("14").Cap1
         COLCONCEPTOS("PGR1").Total += COLCONCEPTOS("14").Total

         COLCONCEPTOS("14").Exento = 0
         COLCONCEPTOS("14").Gravado = COLCONCEPTOS("14").Total - COLCONCEPTOS("14").Exento
      Catch ex As Exception
         MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
      End Try
   End Function
   Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_15_TURNOS_DOBLES_
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Try
         COLCONCEPTOS = mCONCEPTOS
         ' Cap1 is a count of shifts paid at double daily salary: Cap1 2 with SueldoDiario 500
         ' gives 2000. A captured concept with Cap1 zero forces Total to 0. An uncaptured one uses
         ' the same formula, so a zero Cap1 there also gives 0.
         If COLCONCEPTOS("15").Capturado Then
            If COLCONCEPTOS("15").Cap1 <> 0 Then
               COLCONCEPTOS("15").Total = COLCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            Else
               COLCONCEPTOS("15").Total = 0
            End If
         Else
            COLCONCEPTOS("15").Total = COLCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
         End If
         ' Cap2 adds a flat amount on top of the computed pay before the PGR1 sum.
         COLCONCEPTOS("15").Total += COLCONCEPTOS("15").Cap2
         COLCONCEPTOS("PGR1").Total += COLCONCEPTOS("15").Total
         COLCONCEPTOS("15").Exento = 0
         COLCONCEPTOS("15").Gravado = COLCONCEPTOS("15").Total - COLCONCEPTOS("15").Exento
      Catch ex As Exception
         MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
      End Try
   End Function
   Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_16_DEVOLUCION_FONACOT_
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Try
         TRABAJADOR = mTRABAJADOR
         COLCONCEPTOS = mCONCEPTOS
         ' When captured, Cap1 days times the daily salary gives Total; if Cap1 is zero, the Cap2
         ' amount is used instead. Uncaptured, Total is left as it was.
         If COLCONCEPTOS("16").Capturado Then
            If COLCONCEPTOS("16").Cap1 <> 0 Then
               COLCONCEPTOS("16").Total = COLCONCEPTOS("16").Cap1 * TRABAJADOR.SueldoDiario
            Else
               COLCONCEPTOS("16").Total = COLCONCEPTOS("16").Cap2
            End If
         End If
         ' The whole amount is exempt and nothing is added to PGR1.
         COLCONCEPTOS("16").Exento = COLCONCEPTOS("16").Total
         COLCONCEPTOS("16").Gravado = 0
      Catch ex As Exception
         MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
      End Try
   End Function
   Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_16A_COMPENSACION_GRATIFICACION_
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS

      Try
         TRABAJADOR = mTRABAJADOR
         COLCONCEPTOS = mCONCEPTOS

         ' Cap1 hours at one eighth of the daily salary, doubled: Cap1 4 with SueldoDiario 800
         ' gives 4 × 100 × 2 = 800.
         If COLCONCEPTOS("16A").Capturado Then COLCONCEPTOS("16A").Total = COLCONCEPTOS("16A").Cap1 * (TRABAJADOR.SueldoDiario / 8) * 2

         ' Cap2 is added even when not captured, in which case it adds to whatever Total already
         ' holds.
         COLCONCEPTOS("16A").Total += COLCONCEPTOS("16A").Cap2
         COLCONCEPTOS("PGR1").Total += COLCONCEPTOS("16A").Total
         COLCONCEPTOS("16A").Exento = 0
         COLCONCEPTOS("16A").Gravado = COLCONCEPTOS("16A").Total - COLCONCEPTOS("16A").Exento
      Catch ex As Exception
         MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
      End Try
   End Function
   Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_16B_COMPENSACION_TEMPORAL_
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS

      Try
         TRABAJADOR = mTRABAJADOR
         COLCONCEPTOS = mCONCEPTOS

         ' A captured Cap1 becomes Total; Cap2 is then added on top, so uncaptured calls add Cap2
         ' to the existing Total.
         If COLCONCEPTOS("16B").Capturado Then COLCONCEPTOS("16B").Total = COLCONCEPTOS("16B").Cap1

         COLCONCEPTOS("16B").Total += COLCONCEPTOS("16B").Cap2
         COLCONCEPTOS("PGR1").Total += COLCONCEPTOS("16B").Total
         COLCONCEPTOS("16B").Exento = 0
         COLCONCEPTOS("16B").Gravado = COLCONCEPTOS("16B").Total - COLCONCEPTOS("16B").Exento
      Catch ex As Exception
         MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
      End Try
   End Function

   Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_17B_FESTIVO_SINDICAL_
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS

      Try
         TRABAJADOR = mTRABAJADOR
         COLCONCEPTOS = mCONCEPTOS

         ' Same pattern as p_16B: a captured Cap1 becomes Total, Cap2 is added, the sum goes into
         ' PGR1, and the amount is fully taxed.
         If COLCONCEPTOS("17B").Capturado Then COLCONCEPTOS("17B").Total = COLCONCEPTOS("17B").Cap1

         COLCONCEPTOS("17B").Total += COLCONCEPTOS("17B").Cap2
         COLCONCEPTOS("PGR1").Total += COLCONCEPTOS("17B").Total
         COLCONCEPTOS("17B").Exento = 0
         COLCONCEPTOS("17B").Gravado = COLCONCEPTOS("17B").Total - COLCONCEPTOS("17B").Exento
      Catch ex As Exception
         MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
      End Try
   End Function
   Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_17_FESTIVOTRABAJADO_
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Dim prd As CLS_PERIODO
      Try
         TRABAJADOR = mTRABAJADOR
         COLCONCEPTOS = mCONCEPTOS
         prd = mPERIODO
         ' The daily reference is UMA_Diario when AplicaUma is "SI", otherwise SalarioMinimoDf.
         Dim EXENTOS_ As Double = IIf(COLCONCEPTOS("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
         ' Always recomputed, with no Capturado check: Cap1 days at double daily salary plus the
         ' Cap2 amount.
         COLCONCEPTOS("17").Total = COLCONCEPTOS("17").Cap1 * TRABAJADOR.SueldoDiario * 2 + COLCONCEPTOS("17").Cap2
         COLCONCEPTOS("PGR1").Total += COLCONCEPTOS("17").Total
         COLCONCEPTOS("17").Exento = 0
         ' Fewer than 2 days caps the exempt half at 5 references, otherwise at 10. With a
         ' reference of 100, Cap1 1 and SueldoDiario 600, Total 1200 has a half of 600, which is
         ' over 500, so 500 is exempt and 700 taxed.
         If COLCONCEPTOS("17").Cap1 < 2 Then
            If (COLCONCEPTOS("17").Total / 2) > EXENTOS_ * 5 Then
               COLCONCEPTOS("17").Exento = EXENTOS_ * 5
            Else
               COLCONCEPTOS("17").Exento = COLCONCEPTOS("17").Total / 2
            End If
         Else
            If (COLCONCEPTOS("17").Total / 2) > EXENTOS_ * 10 Then
               COLCONCEPTOS("17").Exento = EXENTOS_ * 10
            Else
               COLCONCEPTOS("17").Exento = COLCONCEPTOS("17").Total / 2
            End If
         End If
         ' EX17 is assigned, not accumulated, so it holds only this concept's exempt amount.
         COLCONCEPTOS("EX17").Total = COLCONCEPTOS("17").Exento
         COLCONCEPTOS("17").Gravado = COLCONCEPTOS("17").Total - COLCONCEPTOS("17").Exento
      Catch ex As Exception
         MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
      End Try
   End Function
   Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_18_DESCANSOTRABAJADO_

      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Dim prd As CLS_PERIODO
      Try
         TRABAJADOR = mTRABAJADOR
         COLCONCEPTOS = mCONCEPTOS
         prd = mPERIODO
         ' Same rule as p_17: the reference follows AplicaUma, and the cap is 5 references under 2
         ' days and 10 from 2 days up.
         Dim EXENTOS_ As Double = IIf(COLCONCEPTOS("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
         COLCONCEPTOS("18").Total = COLCONCEPTOS("18").Cap1 * TRABAJADOR.SueldoDiario * 2 + COLCONCEPTOS("18").Cap2
         COLCONCEPTOS("PGR1").Total += COLCONCEPTOS("18").Total
         COLCONCEPTOS("18").Exento = 0
         If COLCONCEPTOS("18").Cap1 < 2 Then
            If (COLCONCEPTOS("18").Total / 2) > EXENTOS_ * 5 Then
               COLCONCEPTOS("18").Exento = EXENTOS_ * 5
            Else
               COLCONCEPTOS("18").Exento = COLCONCEPTOS("18").Total / 2
            End If
         Else
            If (COLCONCEPTOS("18").Total / 2) > EXENTOS_ * 10 Then
               COLCONCEPTOS("18").Exento = EXENTOS_ * 10
            Else
               COLCONCEPTOS("18").Exento = COLCONCEPTOS("18").Total / 2
            End If
         End If
         ' EX18 is overwritten with this concept's exempt amount.
         COLCONCEPTOS("EX18").Total = COLCONCEPTOS("18").Exento
         COLCONCEPTOS("18").Gravado = COLCONCEPTOS("18").Total - COLCONCEPTOS("18").Exento
      Catch ex As Exception
         MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
      End Try
   End Function
   Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_19_PRIMA_DOMINICAL_
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim prd As CLS_PERIODO
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Dim mtaUMA As Double, ua As Double

      Try
         TRABAJADOR = mTRABAJADOR
         prd = mPERIODO
         COLCONCEPTOS = mCONCEPTOS
         ' Runs when either count is nonzero or the concept is captured; a captured concept with
         ' both counts zero changes nothing.
         If COLCONCEPTOS("19").Cap1 <> 0 Or COLCONCEPTOS("19").Cap2 <> 0 Or COLCONCEPTOS("19").Capturado Then

            ' A Cap2 count takes precedence and skips the worker-type, department, position and
            ' rest-day exclusions applied to Cap1.
            If COLCONCEPTOS("19").Cap2 <> 0 Then
               ' Count × daily salary × the PrimaDominical factor. For example, Cap2 2,
               ' SueldoDiario 500 and a factor of 0.25 give 250.
               COLCONCEPTOS("19").Total = COLCONCEPTOS("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

               ' Exento_UMA here is a Boolean, unlike the AplicaUma string used elsewhere. Exempt
               ' is capped at one reference per Sunday: with a reference of 100, 2 Sundays cap it
               ' at 200, so 250 splits into 200 exempt and 50 taxed.
               mtaUMA = IIf(COLCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
               If COLCONCEPTOS("19").Total > mtaUMA * COLCONCEPTOS("19").Cap2 Then
                  COLCONCEPTOS("EX19").Total = mtaUMA * COLCONCEPTOS("19").Cap2
                  COLCONCEPTOS("19").Exento = mtaUMA * COLCONCEPTOS("19").Cap2
                  COLCONCEPTOS("19").Gravado = COLCONCEPTOS("19").Total - COLCONCEPTOS("19").Exento
               Else
                  COLCONCEPTOS("EX19").Total = COLCONCEPTOS("19").Total
                  COLCONCEPTOS("19").Exento = COLCONCEPTOS("19").Total
                  COLCONCEPTOS("19").Gravado = COLCONCEPTOS("19").Total - COLCONCEPTOS("19").Exento
               End If

            Else

               If COLCONCEPTOS("19").Cap1 <> 0 Then
                  ' The exclusion lists are matched as ",code,", so a list must start and end with
                  ' a comma: ",A,B," matches B, but "A,B" does not.
                  If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + TRABAJADOR.TipoTrabajador.Trim + ",") <> 0 Then
                     ' An excluded worker gets Capturado cleared, and the function exits leaving
                     ' Total, Exento and EX19 as they were.
                     COLCONCEPTOS("19").Capturado = False
                     Exit Function
                  End If

                  If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + TRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then
                     COLCONCEPTOS("19").Capturado = False
                     Exit Function
                  End If

                  If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + TRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then
                     COLCONCEPTOS("19").Capturado = False
                     Exit Function
                  End If

                  ' Workers with a rest day on "DOMINGO" get no Cap1-based premium.
                  If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                     COLCONCEPTOS("19").Capturado = False
                     Exit Function
                  End If

                  COLCONCEPTOS("19").Total = COLCONCEPTOS("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                  ' Same split as the Cap2 branch, with the cap scaled by Cap1 instead of Cap2.
                  mtaUMA = IIf(COLCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                  If COLCONCEPTOS("19").Total > mtaUMA * COLCONCEPTOS("19").Cap1 Then
                     COLCONCEPTOS("EX19").Total = mtaUMA * COLCONCEPTOS("19").Cap1
                     COLCONCEPTOS("19").Exento = mtaUMA * COLCONCEPTOS("19").Cap1
                     COLCONCEPTOS("19").Gravado = COLCONCEPTOS("19").Total - COLCONCEPTOS("19").Exento
                  Else
                     COLCONCEPTOS("EX19").Total = COLCONCEPTOS("19").Total
                     COLCONCEPTOS("19").Exento = COLCONCEPTOS("19").Total
                     COLCONCEPTOS("19").Gravado = COLCONCEPTOS("19").Total - COLCONCEPTOS("19").Exento
                  End If


               End If
            End If
         End If

      Catch ex As Exception
         MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
      End Try
   End Function
   Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.p_20_VACACIONES_
      Dim TRABAJADOR As CLS_TRABAJADORc
      Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Dim ua As String, ub As Integer
      Try
         TRABAJADOR = mTRABAJADOR
         COLCONCEPTOS = mCONCEPTOS
         ' When captured, Cap1 days times the daily salary gives Total and the count is copied to
         ' DVAC.Cap1; if Cap1 is zero, the Cap2 amount is used.
         If COLCONCEPTOS("20").Capturado Then
            If COLCONCEPTOS("20").Cap1 <> 0 Then
               COLCONCEPTOS("20").Total = COLCONCEPTOS("20").Cap1 * TRABAJADOR.SueldoDiario
               COLCONCEPTOS("DVAC").Cap1 = COLCONCEPTOS("20").Cap1
            Else
               COLCONCEPTOS("20").Total = COLCONCEPTOS("20").Cap2
            End If

         Else
            ' When not captured, the day count comes from DVAC.Total, and Cap1 is set to that
            ' count.
            If COLCONCEPTOS("DVAC").Total > 0 Then
               COLCONCEPTOS("20").Total = TRABAJADOR.SueldoDiario * COLCONCEPTOS("DVAC").Total
               COLCONCEPTOS("20").Cap1 = COLCONCEPTOS("DVAC").Total
            End If
         End If
         ' Added to PGR1 in every path, including an unchanged Total; the amount is fully taxed.
         COLCONCEPTOS("PGR1").Total += COLCONCEPTOS("20").Total

         COLCONCEPTOS("20").Exento = 0
         COLCONCEPTOS("20").Gravado = COLCONCEPTOS("20").Total - COLCONCEPTOS("20").Exento
      Catch ex As Exception
         MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
      End Try
   End Function

   Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.P_20A_VacacionesProporcionNom
      Dim FORMULAC01 As CLS_COLLECTION_CONCEPTOS
      Dim NomTra As CLS_TRABAJADORc
      Dim NomPrd As CLS_PERIODO

      Dim AntiguedadEnAñosT As Integer
      Dim ar_Datos As DataRow()
      Dim DiasDeVacaciones As Integer
      Dim PorcentajePD As Double
      Dim Proporcion As Double

      Dim DiasMes As Integer
      Dim DiasPago As Integer

      Try
         FORMULAC01 = mCONCEPTOS
         NomTra = mTRABAJADOR
         NomPrd = mPERIODO

         ' Day count of the month in which the period starts.
         DiasMes = Date.DaysInMonth(Year(NomPrd.FechaInicial), Month(NomPrd.FechaInicial))
         DiasPago = 0
         ' One extra day is paid only if all of these hold: a 31-day month, a category starting
         ' with "Q", IsMesFin, a worker type starting with "C", and PagoConfianza.
         If DiasMes = 31 And Mid(NomPrd.Categoria, 1, 1) = "Q" And NomPrd.IsMesFin And Mid(NomTra.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
            DiasPago = 1
         End If


         ' Completed years of service at the period end. Adding 1 gives the current year of
         ' service: hired in December with the period ending the next January gives 0 + 1 = 1.
         AntiguedadEnAñosT = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
         ' Looks up the vacation row for the worker type and the current service year, using a
         ' filter string built by concatenation. Only the first matching row is used.
         ar_Datos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntiguedadEnAñosT & "'")

         DiasDeVacaciones = 0
         PorcentajePD = 0
         Proporcion = 0
         ' With no matching row, the proportion stays 0, so both "21" and "20A" receive zero.
         If ar_Datos.Length > 0 Then
            DiasDeVacaciones = ar_Datos(0).Item("dias_vacaciones")
            PorcentajePD = ar_Datos(0).Item("porcentaje_prima")
            ' Vacation days spread over a year: 12 days gives 12 / 365, about 0.0329 per day.
            Proporcion = DiasDeVacaciones / 365
         End If

         ' Hands the proportion to concept "21" as a captured value, so the "21" calculation
         ' receives it.
         FORMULAC01("21").Cap1 = Proporcion
         FORMULAC01("21").Capturado = True

         FORMULAC01("20A").Cap1 = Proporcion
         ' Example: a proportion of 12 / 365 with DNOM 15, DPEND 0, one extra day and SueldoDiario
         ' 365 gives 12 / 365 × 16 × 365 = 192. The whole amount is taxed.
         FORMULAC01("20A").Total = (Proporcion) * (FORMULAC01("DNOM").Total + FORMULAC01("DPEND").Total + DiasPago) * NomTra.SueldoDiario

         FORMULAC01("20A").Exento = 0
         FORMULAC01("20A").Gravado = FORMULAC01("20A").Total
      Catch ex As Exception
         MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
      End Try
   End Function
End Class
