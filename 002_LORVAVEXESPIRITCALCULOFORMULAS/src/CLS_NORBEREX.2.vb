' Computes payroll concepts for one worker and period: double shifts, Sunday premium, several
' forms of vacation pay and the vacation premium, plus a helper that splits holiday pay. Each
' public method reads and writes CLS_CONCEPTO entries of the passed collection by string key,
' setting Total, Exento and Gravado. Most methods also add amounts into the shared "PGR1" and
' "EXEN" entries, so each should run once per calculation, or those sums grow again. The vacation
' premium reads the "20" and "20A" totals, and some vacation methods read "DVAC", so those entries
' must be filled first. Global gPARAMS02, gdtFESTIVOS and dbTIPOSINTEGRACION supply rates, caps
' and lookups. Every method catches its own exceptions, shows the message in a MessageBox and
' returns, leaving any entries it already changed as they are.
Imports Minetra
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_NORBEREX
   Implements I_FORMULARIO

   ''' <summary>
   ''' Returns a four-slot array for holiday pay. Slot 0 is the gross at twice the daily wage for
   ''' Dias days. Slots 1 and 2 split that gross against an exempt cap of five minimum wages per
   ''' unit of nExentos, less MontoAnterior already used. On an exception it shows a message and
   ''' returns Nothing, so callers get no array.
   ''' </summary>
   Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal Dias As Double, _
                                  ByVal MontoAnterior As Double, _
                                  ByVal nExentos As Double) As Double()

      Dim aResultado(3) As Double
      Try

         Dim SalarioMinimo As Double
         ' GetSalarioMinimo_ supplies the minimum wage for this worker and period; both the cap
         ' and the final wage comparison depend on it.
         SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
         Dim nExentoFestivo As Double
         ' Cap example: a minimum wage of 100 and nExentos of 1 give 500.
         nExentoFestivo = SalarioMinimo * 5 * nExentos
         ' Starts from the current daily wage. It is replaced by SalarioAnterior only when a
         ' holiday in the cut window falls on or before the worker's change date.
         Dim SueldoLaborado As Double = mTRABAJADOR.SueldoDiario

         ' Only workers with a movement inside the period are checked against holidays; the others
         ' keep the current wage.
         If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then

            If Not gdtFESTIVOS Is Nothing AndAlso gdtFESTIVOS.Rows.Count > 0 Then

               ' Filters holiday rows by their mes and dia columns, with no year. Within one month
               ' the two clauses are joined by AND, covering the start day through the end day.
               ' Across months they are joined by OR, so a cut from day 25 of month 1 to day 7 of
               ' month 2 gives (mes = 1 AND dia >= 25) OR (mes = 2 AND dia <= 7).
               Dim strFiltro As String = "(mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day & _
                                       ") " & IIf(mPERIODO.FechaCorteInicial.Month = mPERIODO.FechaCorteFinal.Month, "AND", "OR") & " (mes = " & mPERIODO.FechaCorteFinal.Month & " AND dia <= " & mPERIODO.FechaCorteFinal.Day & ")"

               Dim dRows() As DataRow
               dRows = gdtFESTIVOS.Select(strFiltro)

               If dRows.Length > 0 Then

                  ' Only the first matching row is used. Its date is rebuilt as day/month plus the
                  ' cut start's year, and CDate parses it under the current culture, so that
                  ' culture must read day first.
                  Dim sFecha As String = dRows(0)("dia").ToString & "/" & _
                                        dRows(0)("mes").ToString & "/" & _
                                        mPERIODO.FechaCorteInicial.Year
                  Dim FECHA_PARAMETRO As Date = CDate(sFecha)

                  ' A holiday on or before FechaModificacion is paid at the previous wage.
                  If FECHA_PARAMETRO <= mTRABAJADOR.FechaModificacion Then
                     SueldoLaborado = mTRABAJADOR.SalarioAnterior
                  End If
               End If
            End If
         End If

         ' Gross holiday pay, e.g. a wage of 200 and 2 days give 800.
         aResultado(0) = SueldoLaborado * 2 * Dias

         ' The test uses the current SueldoDiario, not the possibly replaced wage. At or below the
         ' minimum, the whole gross goes to slot 1 and slot 2 stays 0.
         If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
            aResultado(1) = aResultado(0)

         Else
            ' Half the gross is split off only when that half plus MontoAnterior fits the cap.
            ' With cap 500, gross 800 and prior 50, the sum 450 fits, so slots 1 and 2 get 400
            ' each.
            If (aResultado(0) / 2) + MontoAnterior <= nExentoFestivo Then
               aResultado(1) = aResultado(0) / 2
               aResultado(2) = aResultado(0) / 2
            Else
               ' Otherwise slot 1 takes what remains of the cap and slot 2 takes the rest of the
               ' gross. A prior of 200 gives 300 and 500, which still sum to 800.
               aResultado(1) = nExentoFestivo - MontoAnterior
               aResultado(2) = aResultado(0) - nExentoFestivo + MontoAnterior
            End If
         End If

         SUB_FESTIVO_ = aResultado

      Catch ex As Exception
         MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
      End Try

   End Function

   ''' <summary>
   ''' Double-shift concept "13". Captured values are tried in order Cap1, Cap2, Cap3. Cap1 counts
   ''' units at twice the daily wage, e.g. 3 × (250 × 2) = 1500, while Cap2 or Cap3 is taken as a
   ''' fixed amount. When the concept is not captured, Total keeps its current value.
   ''' </summary>
   Public Function p_13_TurnosDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Try
         Dim C13 As CLS_CONCEPTO
         C13 = mCONCEPTOS.Item("13")
         If C13.Capturado Then
            If C13.Cap1 <> 0 Then
               C13.Total = C13.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            Else
               If C13.Cap2 <> 0 Then
                  C13.Total = C13.Cap2
               Else
                  If C13.Cap3 <> 0 Then
                     C13.Total = C13.Cap3
                  Else
                     C13.Total = 0
                  End If
               End If
            End If
         End If


         ' The whole amount is taxed: Exento is 0 and Gravado equals Total. Nothing is added to
         ' PGR1 or EXEN here.
         C13.Exento = 0
         C13.Gravado = C13.Total - C13.Exento

      Catch ex As Exception
         MessageBox.Show("p_13_TurnosDobles : " & ex.Message)
      End Try

   End Function


   ''' <summary>
   ''' Sunday premium for concept "19". Cap2 is used first and skips every exclusion; Cap1 is used
   ''' only when Cap2 is zero and the worker passes the exclusion lists. The part up to one minimum
   ''' wage per Sunday is exempt and recorded in "EX19", and any excess is added to "PGR1". At the
   ''' end, EX19's Total is added to "EXEN".
   ''' </summary>
   Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Dim eLaborados As CLS_CONCEPTO
      Try
         Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim oPERIODO As CLS_PERIODO = mPERIODO
         Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

         If oCONCEPTOS.Item("19").Cap1 <> 0 Or _
            oCONCEPTOS.Item("19").Cap2 <> 0 Or oCONCEPTOS.Item("19").Capturado Then

            If oCONCEPTOS.Item("19").Cap2 <> 0 Then
               ' Total is daily wage × Sundays × the PrimaDominical rate, e.g. 500 × 2 × 0.25 =
               ' 250.
               oCONCEPTOS.Item("19").Total = (oTRABAJADOR.SueldoDiario * oCONCEPTOS.Item("19").Cap2) * gPARAMS02.PrimaDominical

               Dim SalarioMinimo As Double
               SalarioMinimo = GetSalarioMinimo_(oTRABAJADOR, oPERIODO)

               ' The exempt limit is one minimum wage per Sunday. With a minimum of 100 and 2
               ' Sundays the limit is 200, so a premium of 250 exempts 200, taxes 50 and adds 50
               ' to PGR1.
               If oCONCEPTOS.Item("19").Total > SalarioMinimo * oCONCEPTOS.Item("19").Cap2 Then
                  oCONCEPTOS.Item("EX19").Total = SalarioMinimo * oCONCEPTOS.Item("19").Cap2
                  eLaborados = oCONCEPTOS.Item("PGR1")
                  eLaborados.Total += (oCONCEPTOS.Item("19").Total - SalarioMinimo * oCONCEPTOS.Item("19").Cap2)
                  oCONCEPTOS.Item("19").Exento = SalarioMinimo * oCONCEPTOS.Item("19").Cap2
                  oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
               Else
                  ' At or under the limit the whole premium is exempt and PGR1 is not touched.
                  oCONCEPTOS.Item("EX19").Total = oCONCEPTOS.Item("19").Total
                  oCONCEPTOS.Item("19").Exento = oCONCEPTOS.Item("19").Total
                  oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
               End If
            Else
               If oCONCEPTOS.Item("19").Cap1 <> 0 Then
                  ' Each parameter is a comma-separated list of worker types, departments or
                  ' positions that get no premium. Entries are compared exactly to the trimmed
                  ' worker fields.
                  Dim aTipoTrabajador() As String = gPARAMS02.NoPagaPrimaDominicalTT.Split(",")
                  Dim aTrabajador() As String = gPARAMS02.NoPagaPrimaDominicalDepto.Split(",")
                  Dim aPuesto() As String = gPARAMS02.NoPagaPrimaDominicalPuesto.Split(",")
                  Dim L As Integer
                  For L = 0 To UBound(aTipoTrabajador)
                     ' Exit Function returns before the EXEN accumulation at the end, so excluded
                     ' workers add nothing to EXEN and leave concept 19 unchanged.
                     If aTipoTrabajador(L) = mTRABAJADOR.TipoTrabajador.Trim Then Exit Function
                  Next
                  For L = 0 To UBound(aTrabajador)
                     If aTrabajador(L) = mTRABAJADOR.ClaveDepartamento.Trim Then Exit Function
                  Next
                  For L = 0 To UBound(aPuesto)
                     If aPuesto(L) = mTRABAJADOR.ClavePuesto.Trim Then Exit Function
                  Next
                  ' Workers whose first or second rest day is Sunday are excluded the same way.
                  If oTRABAJADOR.Descanso1.Trim = "DOMINGO" Or oTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                  oCONCEPTOS.Item("19").Total = oCONCEPTOS.Item("19").Cap1 * _
                                                (oTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical

                  Dim SalarioMinimo As Double
                  SalarioMinimo = GetSalarioMinimo_(oTRABAJADOR, oPERIODO)

                  ' Same split as the Cap2 branch, with Cap1 as the Sunday count.
                  If oCONCEPTOS.Item("19").Total > SalarioMinimo * oCONCEPTOS.Item("19").Cap1 Then
                     oCONCEPTOS.Item("EX19").Total = SalarioMinimo * oCONCEPTOS.Item("19").Cap1
                     eLaborados = oCONCEPTOS.Item("PGR1")
                     eLaborados.Total += (oCONCEPTOS.Item("19").Total - SalarioMinimo * oCONCEPTOS.Item("19").Cap1)

                     oCONCEPTOS.Item("19").Exento = SalarioMinimo * oCONCEPTOS.Item("19").Cap1
                     oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                  Else
                     oCONCEPTOS.Item("EX19").Total = oCONCEPTOS.Item("19").Total
                     oCONCEPTOS.Item("19").Exento = oCONCEPTOS.Item("19").Total
                     oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento

                  End If
               End If
            End If
         End If
         ' Reached on every path that does not exit early, including when concept 19 is flagged
         ' but both counts are zero. In that case whatever EX19 already held is added.
         eLaborados = oCONCEPTOS.Item("EXEN")
         eLaborados.Total += oCONCEPTOS.Item("EX19").Total

      Catch ex As Exception
         MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
      End Try

   End Function


   ''' <summary>
   ''' Vacation pay concept "20". Cap1 days are multiplied by the daily wage and also copied to
   ''' DVAC.Cap1; otherwise Cap2 or Cap3 is used as an amount. Failing those, a positive DVAC.Total
   ''' is used as days times the daily wage. If none applies, Total keeps its value; the whole Total
   ''' is then added to PGR1 and taxed.
   ''' </summary>
   Public Function p_20_Vacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim C20 As CLS_CONCEPTO
      Try

         If mCONCEPTOS.Item("20").Cap1 <> 0 Then
            mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap1 * mTRABAJADOR.SueldoDiario
            mCONCEPTOS.Item("DVAC").Cap1 = mCONCEPTOS.Item("20").Cap1
         Else
            If mCONCEPTOS.Item("20").Cap2 <> 0 Then
               mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap2
            Else
               If mCONCEPTOS.Item("20").Cap3 <> 0 Then
                  mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap3
               ElseIf mCONCEPTOS.Item("DVAC").Total > 0 Then
                  mCONCEPTOS.Item("20").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("DVAC").Total
               End If
            End If
         End If

         ' PGR1 grows by the full vacation amount on every call, even when Total was left from
         ' before.
         C20 = mCONCEPTOS.Item("PGR1")
         C20.Total += mCONCEPTOS.Item("20").Total

         mCONCEPTOS.Item("20").Exento = 0
         mCONCEPTOS.Item("20").Gravado = mCONCEPTOS.Item("20").Total - mCONCEPTOS.Item("20").Exento

      Catch ex As Exception
         MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
      End Try

   End Function


   ''' <summary>
   ''' Concept "20A", computed on a captured path or a proportional one. When captured, it is Cap1
   ''' days times the daily wage, else Cap2 as an amount, else 0. Otherwise vacation days are
   ''' accrued from the last anniversary to the termination date. Both paths add Total to PGR1 and
   ''' tax all of it.
   ''' </summary>
   Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      Dim fI As Date

      Dim diasAcumulados As Integer
      Dim acumuladoVacaciones As Double
      Dim diasADevengar As Double
      Dim cantidadDevengada As Double
      Dim primaVacacional As Double

      Try

         If oCONCEPTOS.Item("20A").Capturado Then
            If oCONCEPTOS.Item("20A").Cap1 <> 0 Then
               oCONCEPTOS.Item("20A").Total = _
               oCONCEPTOS.Item("20A").Cap1 * oTRABAJADOR.SueldoDiario
            Else
               If oCONCEPTOS.Item("20A").Cap2 <> 0 Then
                  oCONCEPTOS.Item("20A").Total = oCONCEPTOS.Item("20A").Cap2
               Else : oCONCEPTOS.Item("20A").Total = 0
               End If
            End If

            Dim eLaborados As CLS_CONCEPTO
            eLaborados = oCONCEPTOS.Item("PGR1")
            eLaborados.Total += oCONCEPTOS.Item("20A").Total
            oCONCEPTOS.Item("20A").Exento = 0
            oCONCEPTOS.Item("20A").Gravado = oCONCEPTOS.Item("20A").Total - oCONCEPTOS.Item("20A").Exento
         Else

            ' fnUltimoAniversario gives the anniversary the accrual starts from. If FechaBaja is
            ' earlier than it, the previous year's anniversary is used instead.
            fI = fnUltimoAniversario(oTRABAJADOR.FechaIngreso)

            If oTRABAJADOR.FechaBaja < fI Then fI = DateAdd(DateInterval.Year, -1, fI)
            ' Counts days inclusively, so an anniversary and a FechaBaja on the same day give 1.
            diasAcumulados = DateDiff(DateInterval.Day, fI, oTRABAJADOR.FechaBaja) + 1
            'oTRABAJADOR.DiasAusentismo es el Numero de dias que el trabajador estuvo ausente por Licencias sin sueldo,incapacidad,etc.
            diasAcumulados -= oTRABAJADOR.DiasAusentismo

            'oTRABAJADOR.PrestacionVacaciones es lo que dice la ley en cuanto al maximo de vacaciones, ejemplo 12 dias en el primer año
            'dias a devengar (DAD),es la cantidad de dias al año que le corresponden por Ley(LFT) según sea el año de antiguedad del trabajador
            diasADevengar = oTRABAJADOR.PrestacionVacaciones / 365

            'dias que acumula el trabajador
            acumuladoVacaciones = diasADevengar * diasAcumulados
            ' Example: PrestacionVacaciones of 12, 30 days and no absences give 12/365 × 30 ≈
            ' 0.986 days. At a wage of 300 that is about 295.89.
            cantidadDevengada = acumuladoVacaciones * oTRABAJADOR.SueldoDiario
            'calculo de la prima vacacional

            primaVacacional = (cantidadDevengada + oCONCEPTOS.Item("20A").Total) * (oTRABAJADOR.PrestacionPrimaVacacional / 100)
            ' Cap1 now holds the fractional accrued day count rather than a captured value.
            oCONCEPTOS.Item("20A").Cap1 = acumuladoVacaciones
            oCONCEPTOS.Item("20A").Total = cantidadDevengada

            Dim eLaborados As CLS_CONCEPTO
            eLaborados = oCONCEPTOS.Item("PGR1")
            eLaborados.Total += cantidadDevengada
            oCONCEPTOS.Item("20A").Exento = 0
            oCONCEPTOS.Item("20A").Gravado = oCONCEPTOS.Item("20A").Total - oCONCEPTOS.Item("20A").Exento
         End If

      Catch ex As Exception
         MessageBox.Show("CLS_NORBEREX_fin.p_20A_VacacionesProporcion : " & ex.Message)
      End Try

   End Function
   ''' <summary>
   ''' Alternative computation for "20A". When captured, Total is Cap1 days times the daily wage and
   ''' DVAC.Cap1 receives Cap1, which is 0 on the other captured branch. When not captured, Total is
   ''' DVAC.Total days times the daily wage. The amount goes to PGR1 and is fully taxed.
   ''' </summary>
   Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Try
         With mCONCEPTOS
            If .Item("20A").Capturado Then
               If .Item("20A").Cap1 <> 0 Then
                  .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                  .Item("DVAC").Cap1 = .Item("20A").Cap1
               Else
                  .Item("20A").Total = 0
                  .Item("DVAC").Cap1 = .Item("20A").Cap1
               End If
            Else
               ' Relies on DVAC.Total being filled before this call.
               .Item("20A").Total = (mTRABAJADOR.SueldoDiario * .Item("DVAC").Total)
            End If
            Dim eLaborados As CLS_CONCEPTO
            eLaborados = .Item("PGR1")
            eLaborados.Total += .Item("20A").Total
            .Item("20A").Exento = 0
            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
         End With
      Catch ex As Exception
         MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
      End Try

   End Function

   ''' <summary>
   ''' Chooses the vacation-premium method from gPARAMS02.TipoPrimaVacacional. Any value other than
   ''' "P" or "A" leaves concept 21 and EXEN unchanged.
   ''' </summary>
   Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

      Dim eEXENCION As CLS_CONCEPTO
      Try
         Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim oPERIODO As CLS_PERIODO = mPERIODO
         Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

         If gPARAMS02.TipoPrimaVacacional = "P" Then 'PROPORCIONAL
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCONCEPTOSANUALES)

         ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then ' DE ACUERDO AL ANIVERSARIO
            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oCONCEPTOSANUALES)
         End If

      Catch ex As Exception
         MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
      End Try

   End Function
   ''' <summary>
   ''' Vacation premium "21" with an exempt cap of 15 minimum wages, taken from SalarioMinimoZona.
   ''' Cap1 is days at 25% of the daily wage, Cap2 an amount, and Cap3 a percentage of the 20 plus
   ''' 20A totals. When not captured, Total is 25% of those totals, so p_20 and the 20A methods must
   ''' run first. The exempt part goes to EX21, which is then added to EXEN.
   ''' </summary>
   Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
      Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim oPERIODO As CLS_PERIODO = mPERIODO
      Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

      Dim eEXENCION As CLS_CONCEPTO
      Dim Zona As Double
      Dim nPrimaExentada As Double
      nPrimaExentada = 0
      Try


         ' Example: a zone minimum of 100 gives a cap of 1500.
         Zona = (gPARAMS02.SalarioMinimoZona * 15)

         If oCONCEPTOS.Item("21").Capturado Then
            If oCONCEPTOS.Item("21").Cap1 <> 0 Then
               oCONCEPTOS.Item("21").Total = oCONCEPTOS.Item("21").Cap1 * oTRABAJADOR.SueldoDiario * 0.25
            ElseIf oCONCEPTOS.Item("21").Cap2 <> 0 Then
               oCONCEPTOS.Item("21").Total = oCONCEPTOS.Item("21").Cap2
            ElseIf oCONCEPTOS.Item("21").Cap3 <> 0 Then
               oCONCEPTOS.Item("21").Total = ((oCONCEPTOS.Item("20").Total + oCONCEPTOS.Item("20A").Total) * (oCONCEPTOS.Item("21").Cap3 / 100))
            Else
               oCONCEPTOS.Item("21").Total = 0
            End If
         Else
            oCONCEPTOS.Item("21").Total = ((oCONCEPTOS.Item("20").Total + oCONCEPTOS.Item("20A").Total)) * 0.25
         End If

         ' With annual totals, the cap left this year is the full cap less the EX21 amount
         ' accumulated so far. The year's first period gets the full cap, and an accumulation
         ' whose text equals the cap's text leaves none. In this branch PGR1 is never touched.
         If Not oCONCEPTOSANUALES Is Nothing Then
            Dim Concepto21 As CLS_CONCEPTO
            Concepto21 = mCONCEPTOSANUALES.Item("EX21")

            nPrimaExentada = Zona
            ' The empty branch keeps nPrimaExentada at the full cap.
            If oPERIODO.IsAnioInicio Then
            ElseIf Zona.ToString = Concepto21.AcumuladoAnual.ToString Then
               nPrimaExentada = 0
            Else : nPrimaExentada = Zona - Concepto21.AcumuladoAnual
            End If

            ' A negative remainder counts as zero. Example: cap 1500 with 1200 accumulated leaves
            ' 300, so a Total of 500 gets Exento 300 and Gravado 200.
            If nPrimaExentada < 0 Then nPrimaExentada = 0
            ' When the remainder exceeds Total, the whole premium is exempt.
            If nPrimaExentada > oCONCEPTOS.Item("21").Total Then
               oCONCEPTOS.Item("EX21").Total = oCONCEPTOS.Item("21").Total
               oCONCEPTOS.Item("21").Exento = oCONCEPTOS.Item("21").Total
               oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
            ElseIf nPrimaExentada > 0 Then
               oCONCEPTOS.Item("EX21").Total = nPrimaExentada
               oCONCEPTOS.Item("21").Exento = nPrimaExentada
               oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
               ' se agrega el minimo gravado se gravará al tomar en cuenta el acumulado ANUAL
            Else : oCONCEPTOS.Item("EX21").Total = 0.01
               ' With no cap left, EX21 and Exento are set to 0.01 while Gravado keeps the full
               ' Total.
               oCONCEPTOS.Item("21").Exento = 0.01
               oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total
            End If
         Else
            ' Without annual totals, only this period is capped. The excess above the cap goes to
            ' PGR1 and the cap goes to EX21. A Total at or below the cap, including zero, is fully
            ' exempt.
            If Zona < oCONCEPTOS.Item("21").Total And oCONCEPTOS.Item("21").Total > 0 Then
               oCONCEPTOS.Item("EX21").Total = Zona
               eEXENCION = oCONCEPTOS.Item("PGR1")
               eEXENCION.Total += (oCONCEPTOS.Item("21").Total - Zona)

               oCONCEPTOS.Item("21").Exento = Zona
               oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento

            Else
               oCONCEPTOS.Item("EX21").Total = oCONCEPTOS.Item("21").Total
               oCONCEPTOS.Item("21").Exento = oCONCEPTOS.Item("21").Total
               oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
            End If
         End If

         ' Runs for every outcome above, adding the exempt amount to EXEN.
         eEXENCION = mCONCEPTOS.Item("EXEN")
         eEXENCION.Total += oCONCEPTOS.Item("EX21").Total

      Catch ex As Exception
         MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
      End Try

   End Function
   ''' <summary>
   ''' Vacation premium "21" computed only in the period that contains the worker's anniversary,
   ''' with a cap of 15 minimum wages from GetSalarioMinimo_. Days and premium percentage start from
   ''' the worker's f_vaca and f_pvaca. They are replaced by the dbTIPOSINTEGRACION row for the
   ''' worker type and seniority when one exists. Outside the anniversary window concept 21 is not
   ''' computed, but EX21's Total is still added to EXEN.
   ''' </summary>
   Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
      Dim eEXENCION As CLS_CONCEPTO
      Dim nAntiguedad As Double
      Dim nPrimaExentada As Double
      Dim nPrima_MaximaExenta As Double
      Dim strFechaBase As String
      Dim dFechaInicio As Date
      Dim dFechaFin As Date
      Dim FECHA_APLICAR As Date
      Dim esPeriodo As Boolean = False
      Dim nDiasVaca As Integer = 0
      Dim nPorcenPrima As Integer = 0
      Try
         Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim oPERIODO As CLS_PERIODO = mPERIODO
         Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

         nPrima_MaximaExenta = GetSalarioMinimo_(oTRABAJADOR, oPERIODO) * 15

         ' An unset FechaIngreso equals the default Date value, so FechaAlta is used instead.
         FECHA_APLICAR = IIf(oTRABAJADOR.FechaIngreso = #12:00:00 AM#, oTRABAJADOR.FechaAlta, oTRABAJADOR.FechaIngreso)
         'Si oTRABAJADOR.FechaIngreso = #12:00:00 AM#, FECHA_APLICAR = oTRABAJADOR.FechaAlta, si no oTRABAJADOR.FechaIngreso

         If Not oPERIODO.IsBisiesto And FECHA_APLICAR.Day.ToString = "29" And FECHA_APLICAR.Month.ToString = "2" Then
            ' A 29 February start becomes 28 February when the period is not flagged as leap, so
            ' the anniversary string built below can be parsed.
            FECHA_APLICAR = FECHA_APLICAR.AddDays(-1)
         End If

         ' Anniversary in the fiscal year Ejercicio, written day/month/year for CDate.
         strFechaBase = FECHA_APLICAR.Day.ToString & "/" & FECHA_APLICAR.Month.ToString & "/" & oPERIODO.Ejercicio.ToString.Trim

         ' "PA" uses the period's own dates and always qualifies.
         If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
            dFechaInicio = oPERIODO.FechaInicial
            dFechaFin = oPERIODO.FechaFinal
            esPeriodo = True
         End If

         ' "IM" and "FM" use the whole MesAcumula month, from day 1 to Dias_Mes. They qualify only
         ' in that month's first or last period respectively. Any other frequency leaves esPeriodo
         ' False and skips the premium.
         If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
            dFechaInicio = CDate("1" & "/" & oPERIODO.MesAcumula & "/" & oPERIODO.Ejercicio)
            dFechaFin = CDate(oPERIODO.Dias_Mes & "/" & oPERIODO.MesAcumula & "/" & oPERIODO.Ejercicio)

            If oPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then esPeriodo = True
            If oPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then esPeriodo = True
         End If


         ' These defaults apply when the lookup finds no row. The premium is computed only when
         ' the frequency qualifies, the start date precedes the window and the anniversary lies
         ' inside it.
         nDiasVaca = oTRABAJADOR.f_vaca
         nPorcenPrima = oTRABAJADOR.f_pvaca
         'Inicia el calculo del congelamiento de PV cuando tiene vacaciones ligadas
         If esPeriodo And FECHA_APLICAR < dFechaInicio And dFechaInicio <= CDate(strFechaBase) And dFechaFin >= CDate(strFechaBase) Then
            'a partir de 2 meses antes ya se congelaron las vacaciones excepto en las compañias en proceso de dictaminacion
            nAntiguedad = DateDiff(DateInterval.Day, FECHA_APLICAR, oPERIODO.FechaInicial.AddMonths(-2)) / 365
            'Conviertes a entero tu nAntiguedad
            nAntiguedad = Decimal.Truncate(nAntiguedad)
            ' Seniority is counted up to two months before the period start, as whole years plus
            ' one. For example, 1,760 days gives 4.82, truncated to 4, so the lookup uses 5.
            nAntiguedad += 1

            'Obtiene los dias de Vacaciones y el porcentaje de prima para cada trabajador, respecto a su antiguedad
            Dim aRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & nAntiguedad & "'")

            ' The filter compares antiguedad as quoted text. With no matching row, the worker
            ' defaults stay.
            If aRows.Length > 0 Then
               nDiasVaca = CInt(aRows(0)("dias_vacaciones"))
               nPorcenPrima = CInt(aRows(0)("porcentaje_prima"))
            End If


            ' Example: 14 days × a wage of 300 × 25/100 = 1050.
            oCONCEPTOS.Item("21").Total = nDiasVaca * oTRABAJADOR.SueldoDiario * (nPorcenPrima / 100)
            ' The annual path mirrors the proportional method. The year's first period gets the
            ' full cap, an accumulated EX21 equal in text to the cap gives none, and otherwise the
            ' cap less the accumulation remains.
            If Not oCONCEPTOSANUALES Is Nothing Then
               Dim Concepto21 As CLS_CONCEPTO
               Concepto21 = oCONCEPTOSANUALES.Item("EX21")

               If oPERIODO.IsAnioInicio Then
                  nPrimaExentada = nPrima_MaximaExenta

               ElseIf nPrima_MaximaExenta.ToString.Trim = Concepto21.AcumuladoAnual.ToString.Trim Then
                  '==== agregado 21/06/2013 se controla la falla de no tomar en cuenta la prima vacacional al inicio del ejercicio, pero con la nueva reforma del 
                  '     empleo esto solo aplicara para momentos que haya padecimientos de enfermedades profecionales que generen vacaciones ligadas.
                  nPrimaExentada = 0
               Else : nPrimaExentada = nPrima_MaximaExenta - Concepto21.AcumuladoAnual
               End If

               ' Negative remainders count as zero. The exempt part is then the smaller of
               ' remainder and Total, or 0.01 when nothing remains, in which case Gravado is Total
               ' less 0.01.
               If nPrimaExentada < 0 Then nPrimaExentada = 0
               If nPrimaExentada > oCONCEPTOS.Item("21").Total Then
                  oCONCEPTOS.Item("EX21").Total = oCONCEPTOS.Item("21").Total
                  oCONCEPTOS.Item("21").Exento = oCONCEPTOS.Item("21").Total
                  oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
               ElseIf nPrimaExentada > 0 Then
                  oCONCEPTOS.Item("EX21").Total = nPrimaExentada
                  oCONCEPTOS.Item("21").Exento = nPrimaExentada
                  oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
               ElseIf nPrimaExentada = 0 Then
                  oCONCEPTOS.Item("EX21").Total = 0.01
                  oCONCEPTOS.Item("21").Exento = 0.01
                  oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
                  ' se agrega el minimo gravado se gravará al tomar en cuenta el acumulado ANUAL
               End If

            Else ' empresas que no trabajan con acumulados anuales
               ' Without annual totals, the cap applies to this period alone and the excess is
               ' added to PGR1. For example, a cap of 1500 and a Total of 2000 exempt 1500 and add
               ' 500.
               If nPrima_MaximaExenta < oCONCEPTOS.Item("21").Total And oCONCEPTOS.Item("21").Total > 0 Then
                  oCONCEPTOS.Item("EX21").Total = nPrima_MaximaExenta
                  eEXENCION = oCONCEPTOS.Item("PGR1")
                  eEXENCION.Total += (oCONCEPTOS.Item("21").Total - nPrima_MaximaExenta)
                  oCONCEPTOS.Item("21").Exento = nPrima_MaximaExenta
                  oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento

               Else
                  oCONCEPTOS.Item("EX21").Total = oCONCEPTOS.Item("21").Total
                  oCONCEPTOS.Item("21").Exento = oCONCEPTOS.Item("21").Total
                  oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
               End If
            End If
         End If

         ' Reached on every path, so EX21's Total is added to EXEN even when the window did not
         ' qualify and concept 21 was not recomputed.
         eEXENCION = mCONCEPTOS.Item("EXEN")
         eEXENCION.Total += oCONCEPTOS.Item("EX21").Total

      Catch ex As Exception
         MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
      End Try


   End Function

   ''' <summary>
   ''' Captured vacation premium "21A". With both Cap1 and Cap2 set, it is Cap1 days × daily wage ×
   ''' Cap2 percent, e.g. 10 × 300 × 25/100 = 750; otherwise a nonzero Cap3 is the amount. If
   ''' neither applies, or the concept is not captured, Total keeps its value.
   ''' </summary>
   Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim oPERIODO As CLS_PERIODO = mPERIODO
      Try

         If oCONCEPTOS.Item("21A").Capturado Then

            If oCONCEPTOS.Item("21A").Cap1 <> 0 AndAlso oCONCEPTOS.Item("21A").Cap2 <> 0 Then

               oCONCEPTOS.Item("21A").Total = (oCONCEPTOS.Item("21A").Cap1 * oTRABAJADOR.SueldoDiario) * (oCONCEPTOS.Item("21A").Cap2 / 100)

            ElseIf oCONCEPTOS.Item("21A").Cap3 <> 0 Then
               oCONCEPTOS.Item("21A").Total = oCONCEPTOS.Item("21A").Cap3
            End If

         End If

         ' Total is added to PGR1 and taxed in full on every call, whether captured or not.
         Dim eEXENCION As CLS_CONCEPTO
         eEXENCION = mCONCEPTOS.Item("PGR1")
         eEXENCION.Total += oCONCEPTOS.Item("21A").Total
         oCONCEPTOS.Item("21A").Exento = 0
         oCONCEPTOS.Item("21A").Gravado = oCONCEPTOS.Item("21A").Total - oCONCEPTOS.Item("21A").Exento

      Catch ex As Exception
         MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
      End Try

   End Function

End Class
