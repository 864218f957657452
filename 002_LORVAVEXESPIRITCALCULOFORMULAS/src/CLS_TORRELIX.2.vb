' Computes individual payroll concepts for one worker in one period; each public p_ routine reads
' and writes entries of the shared concept collection, keyed by codes such as "05", "10" or
' "PGR1". Most routines share one pattern: use Cap1 when the concept was captured by hand,
' otherwise keep or derive Total, then split Total into Exento and Gravado and add the taxable
' amount to a group total (PGR1 or PGR2). The overtime routine merges time records per week and
' passes each week through private helpers that return amount arrays. A running exempt total is
' threaded through those helpers so each week's exemption stays under a minimum-wage cap. Each
' routine catches its own errors and shows them in a message box instead of rethrowing.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
#If Not PROCESO = "VBNET" Then
Imports System.windows.forms
#End If
Imports System.Convert
Imports sc = LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.io

Partial Public Class CLS_TORRELIX
  Implements I_FORMULARIO

  ''' <summary>
  ''' Derives the pending-days concept DPEND and pays those days as concept 05 at the daily salary.
  ''' A captured nonzero Cap1 takes precedence. Otherwise days are computed only for a worker who
  ''' had no perception in the previous period and whose last movement is type A or R, dated inside
  ''' that previous period. There is no return type, so the function returns Nothing and its results
  ''' live in mCONCEPTOS.
  ''' </summary>
  Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        ' DPEND is reset so a worker who matches neither branch contributes zero days; concept 05
        ' is not reset and keeps whatever Total it already held.
        .Item("DPEND").Total = 0
        If .Item("DPEND").Capturado Then
          If .Item("DPEND").Cap1 <> 0 Then
            .Item("DPEND").Total = .Item("DPEND").Cap1
            .Item("05").Cap1 = .Item("DPEND").Total
            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
          End If
        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
          If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
            ' This counts the days from the last movement to the period start. Example: a movement
            ' on the 10th and a period starting on the 16th give 6 days, and at SueldoDiario 300
            ' concept 05 totals 1800.
            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
            ' A movement dated after the period start would give a negative count, so it is
            ' clamped to zero.
            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
            .Item("05").Cap1 = .Item("DPEND").Total
            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
          End If
        End If
        ' Concept 05 is treated as fully taxable and is added to the PGR1 group.
        .Item("PGR1").Total += .Item("05").Total
        .Item("05").Exento = 0
        .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Uses the captured Cap1 when present, otherwise keeps any Total already set. Unlike its
  ''' neighbours, concept 06 is made wholly exempt and is not added to PGR1.
  ''' </summary>
  Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
        .Item("06").Exento = .Item("06").Total
        .Item("06").Gravado = 0
      End With
    Catch ex As Exception
      MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Concept 07 is fully taxable: the captured amount is used if there is one, otherwise the
  ''' existing Total, and the result is added to PGR1.
  ''' </summary>
  Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
        .Item("PGR1").Total += .Item("07").Total
        .Item("07").Exento = 0
        .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same rule as concept 07, applied to concept 08: the captured amount or the existing Total,
  ''' fully taxable and added to PGR1.
  ''' </summary>
  Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1
        .Item("PGR1").Total += .Item("08").Total
        .Item("08").Exento = 0
        .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Derives concept 08A as a ceiling of sixteen zone minimum wages minus concept 31, unless an
  ''' amount was captured. Unlike the other routines here, its result feeds the PGR2 group.
  ''' </summary>
  Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS

        .Item("08A").Total = 0

        With mTRABAJADOR
          .LoadKardexBasico()
        End With

        If .Item("08A").Capturado Then
          .Item("08A").Total = .Item("08A").Cap1
        Else

          Dim SM As Double = gPARAMS02.SalarioMinimoZona
          ' Example: a zone minimum of 200 gives a ceiling of 3200; with concept 31 at 2500 the
          ' compensation is 700. If concept 31 exceeds the ceiling, the result is negative.
          Dim HRS As Double = SM * 16

          ' When concept 31 is zero, the compensation stays at zero rather than taking the full
          ' ceiling, so concept 31 must already be computed before this runs.
          If .Item("31").Total <> 0 Then
            .Item("08A").Total = HRS - .Item("31").Total
          End If

        End If


        .Item("PGR2").Total += .Item("08A").Total
        .Item("08A").Exento = 0
        .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Turns weekly overtime, holiday and rest-day records into concepts 10, 11, 17, 18 and 10C, plus
  ''' their exempt shadows EX10, EX17 and EX18. Each week starts with an exempt budget that the
  ''' doubles, holiday and rest-day shares consume in that order. Horas_Extras carries the exempt
  ''' amount already granted within the week from one helper to the next.
  ''' </summary>
  Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
    ' With no time records the routine returns before any concept is reset.
    If mCONCEPTOSHrs Is Nothing Then Exit Function

    Dim itemp As Integer
    Dim oHoraExtra As CLS_TIEMPoEXTRA

    Try


      Dim j As Integer
      Dim nHrsEx As Integer
      Dim MontoEx As Double
      Dim Horas_Extras As Double
      Dim SubDobles() As Double
      Dim SubTrip() As Double
      Dim SubDes() As Double
      Dim SubHExfijas() As Double
      Dim SubFes() As Double
      Dim aEx As Double
      Dim s10extras As CLS_TIEMPoEXTRA
      Dim sCtrls As CLS_TIEMPoEXTRA_COLLECTION
      Dim Semana As CLS_TIEMPoEXTRA


      Dim nSemana As Integer
      With mPERIODO
        With mCONCEPTOS

          ' Only 10, EX10 and 11 are reset here; 17, 18, 10C, EX17 and EX18 are accumulated with
          ' += and start from whatever value they already held.
          .Item("10").Total = 0
          .Item("EX10").Total = 0
          .Item("11").Total = 0

          Horas_Extras = 0

          sCtrls = New CLS_TIEMPoEXTRA_COLLECTION

          ' itemp ends up as the count of input records, and that count is passed to every helper
          ' as nHorasx.
          itemp = 0
          ' Merges the records into one per week. A record whose week equals the previous record's
          ' week is added into the object already stored under that week's key, so records must
          ' arrive ordered by week for their hours to combine.
          For Each c As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
            itemp += 1
            If c.Semana <> nSemana Then
              s10extras = New CLS_TIEMPoEXTRA
              s10extras.ClaveConcepto = c.Semana.ToString
            Else
              s10extras = sCtrls(c.Semana.ToString)
            End If
            With s10extras
              .DescansoActuales += c.DescansoActuales
              .DescansoAnteriores += c.DescansoAnteriores
              .DescansoTotal += c.DescansoTotal

              .FestivoActual += c.FestivoActual
              .FestivoAnteriores += c.FestivoAnteriores
              .FestivoTotal += c.FestivoTotal

              .HorasExtraActuales += c.HorasExtraActuales
              .HorasExtraAnteriores += c.HorasExtraAnteriores
              .HorasExtraTotales += c.HorasExtraTotales

              .HorasExtra_fijas += c.HorasExtra_fijas

              s10extras.ClavePeriodo = c.ClavePeriodo
              s10extras.Semana = c.Semana
            End With

            sCtrls.Add(s10extras)
            nSemana = c.Semana
          Next c

          nSemana = 0
          ' The minimum wage for this worker and period is the base of the weekly exempt budget.
          Dim nPercep As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
          Dim nDias As Integer
          Dim nHorEx As Integer
          Dim nHorasx As Double
          For Each semana In sCtrls
            ' The weekly exempt budget is 10 minimum wages for categories starting with Q and 5
            ' otherwise, and it is refilled for every week processed.
            nDias = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
            MontoEx = nPercep * nDias 'monto exento
            ' A change of week restarts the exempt amount accumulated across the helpers.
            If semana.Semana <> nSemana Then Horas_Extras = 0

            nHorasx = itemp
            ' The double-hours cap is 18 for Q categories and 9 otherwise. Example: 12 actual
            ' hours in a non-Q week give 9 double hours and 3 triple hours.
            nHrsEx = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
            nHorEx = nHrsEx
            semana.HorasExtraDobles += IIf(semana.HorasExtraActuales >= nHorEx, nHorEx, semana.HorasExtraActuales)
            semana.HorasExtraTriples += IIf(semana.HorasExtraActuales >= nHorEx, semana.HorasExtraActuales - nHorEx, 0)

            If s10extras.IsSemanaTrunca = False Then

              ' The helper returns (0) the pay, (1) the exempt share, (2) the taxable share and
              ' (3) the week's new running exempt amount.
              SubDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, semana.HorasExtraDobles, 0, nHorasx, Horas_Extras)
              .Item("10").Cap1 += semana.HorasExtraDobles

              'PAGO HORAS EXTRAS 5°PUNTO
              .Item("10").Total += SubDobles(0)

              'PARA SALDO
              If semana.HorasExtraDobles > 0 Then Horas_Extras = SubDobles(3)

              'PARA EXENTO TOPE
              aEx = SubDobles(1)

              ' When the exempt share reaches the remaining budget, only the budget is exempt and
              ' the budget is used up. Example: a budget of 1250 against an exempt share of 450
              ' takes the Else branch and leaves 800.
              If aEx >= MontoEx Then
                .Item("EX10").Total += MontoEx
                .Item("10").Exento += MontoEx
                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                MontoEx = 0
              Else
                .Item("EX10").Total += SubDobles(1)
                .Item("PGR1").Total += SubDobles(2)
                .Item("10").Exento += SubDobles(1)
                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                MontoEx -= SubDobles(1)
                MontoEx = IIf(MontoEx <= 0, 0, MontoEx)
              End If

              ' Triple hours are wholly taxable, so Exento is forced to zero and the whole amount
              ' goes to PGR1.
              SubTrip = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, semana.HorasExtraTriples)
              .Item("11").Cap1 += semana.HorasExtraTriples
              .Item("11").Total += SubTrip(0)
              .Item("PGR1").Total += SubTrip(2)
              .Item("11").Exento = 0
              .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

              ' Holiday days are priced by their own helper, which consumes whatever budget the
              ' doubles left for this week.
              SubFes = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, semana.FestivoActual, 0, nHorasx, Horas_Extras)
              .Item("17").Cap1 += semana.FestivoActual
              .Item("17").Total += SubFes(0)
              If semana.FestivoActual > 0 Then Horas_Extras = SubFes(3)
              aEx = SubFes(1)


              ' If the budget is already exhausted but the holiday pay still has an exempt share,
              ' a token 0.01 is booked as exempt and taken out of Gravado.
              If aEx >= MontoEx Then
                If MontoEx > 0 Then
                  .Item("EX17").Total += MontoEx
                  .Item("17").Exento += MontoEx
                  .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                  MontoEx = 0
                Else
                  If .Item("17").Total <> 0 And aEx > 0 Then
                    .Item("EX17").Total += 0.01
                    .Item("17").Exento += 0.01
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    MontoEx = 0
                  End If
                End If
              Else
                If aEx <> 0 Then
                  .Item("EX17").Total += aEx
                  .Item("17").Exento += aEx
                  .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                  MontoEx -= aEx
                  MontoEx = IIf(MontoEx <= 0, 0, MontoEx)
                Else
                  If .Item("17").Total <> 0 And aEx > 0 Then
                    .Item("EX17").Total += 0.01
                    .Item("17").Exento += 0.01
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    MontoEx = 0
                  End If
                End If

              End If

              ' The rest-day helper receives the total record count nHorasx, which scales its
              ' exempt cap.
              SubDes = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, semana.DescansoActuales, 0, nHorasx, Horas_Extras)
              .Item("18").Cap1 += semana.DescansoActuales
              .Item("18").Total += SubDes(0)
              If semana.DescansoActuales > 0 Then Horas_Extras = SubDes(3)
              aEx = SubDes(1)


              If aEx >= MontoEx Then
                .Item("EX18").Total += MontoEx
                .Item("18").Exento += MontoEx
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                MontoEx = 0
              Else
                .Item("EX18").Total += SubDes(1)
                .Item("PGR1").Total += SubDes(2)
                .Item("18").Exento += SubDes(1)
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                MontoEx -= SubDes(1)
                MontoEx = IIf(MontoEx <= 0, 0, MontoEx)
              End If

              ' Fixed overtime does not draw on MontoEx, but its exempt share still counts in
              ' Horas_Extras. Each helper returns the week's new running total in (3).
              SubHExfijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, semana.HorasExtra_fijas, 0, nHorasx, Horas_Extras)
              .Item("10C").Cap1 += semana.HorasExtra_fijas
              .Item("10C").Total += SubHExfijas(0)
              .Item("EX10").Total += SubHExfijas(1)
              .Item("PGR1").Total += SubHExfijas(2)
              .Item("10C").Exento += SubHExfijas(1)
              .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
              If semana.HorasExtra_fijas > 0 Then Horas_Extras = SubHExfijas(3)
              ' Remembers the week just processed so the next, different week resets Horas_Extras.
              nSemana = semana.Semana

            End If

          Next

          ' Exempt totals are rolled into EXEN once, after all weeks are done; EX10 here already
          ' includes the fixed-overtime exemption.
          .Item("EXEN").Total += .Item("EX10").Total
          .Item("EXEN").Total += .Item("EX17").Total
          .Item("EXEN").Total += .Item("EX18").Total

        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Returns a four-element array: (0) is SueldoDiario / 8 * 3 * Horas and (2) repeats it as the
  ''' taxable part, while (1) and (3) stay zero. Example: a daily salary of 400 and 3 hours give
  ''' 450. Zero or negative hours return all zeros; after an exception the function returns Nothing.
  ''' </summary>
  Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
    Dim nreturn(3) As Double
    Try
      With mTRABAJADOR
        If Horas > 0 Then
          nreturn(0) = .SueldoDiario / 8 * 3 * Horas
          nreturn(2) = nreturn(0)
          nreturn(2) = nreturn(0)
        End If
        Return nreturn
      End With
    Catch ex As Exception
      MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Prices double hours at SueldoDiario / 8 * 2 per hour and splits the pay into exempt and
  ''' taxable parts. The cap is the minimum wage times 10 for Q categories or times 5 otherwise.
  ''' Indexes 0 to 3 hold pay, exempt, taxable and running exempt; with no hours they all stay zero.
  ''' </summary>
  Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
    Dim nSalario As Double
    Dim nDobles As Double
    Dim nReturn(4) As Double
    Dim nSMenterior As Double
    Try
      With mTRABAJADOR
        With mPERIODO
          If Horas > 0 Then

            nSalario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            nDobles = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
            nSMenterior = nSalario * nDobles
            nReturn(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
            ' A salary at or below the minimum wage makes the whole amount exempt, and (2) stays
            ' zero.
            If mTRABAJADOR.SueldoDiario <= nSalario Then
              nReturn(1) = nReturn(0)
              nReturn(3) = nReturn(0)
            Else
              ' Otherwise half the pay is exempt, up to the cap. Example: daily 400, minimum 250
              ' and a non-Q cap of 1250, with 9 hours paying 900, give 450 exempt and 450 taxable.
              If nReturn(0) / 2 <= nSMenterior Then
                nReturn(1) = nReturn(0) / 2
                nReturn(2) = nReturn(0) / 2
                nReturn(3) = nReturn(0) / 2
              Else
                nReturn(1) = nSMenterior
                nReturn(2) = nReturn(0) - nSMenterior
                nReturn(3) = nSMenterior
              End If
            End If

            ' AcumEx is the exempt amount already granted this week. If adding this share would
            ' pass the cap, only the remainder (never below zero) is exempt and (3) is pinned at
            ' the cap. Example: AcumEx 1000 plus a share of 450 against a cap of 1250 leaves 250
            ' exempt and 650 taxable.
            If AcumEx + nReturn(3) > nSMenterior Then
              nReturn(1) = nSMenterior - AcumEx
              If nReturn(1) < 0 Then nReturn(1) = 0
              nReturn(2) = nReturn(0) - nReturn(1)
              nReturn(3) = nSMenterior
            Else
              nReturn(3) = AcumEx + nReturn(3)
            End If

          End If
        End With
        Return nReturn
      End With
    Catch ex As Exception
      MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Uses the same split and weekly accumulation as the double-hours helper, but the hourly rate is
  ''' SueldoDiario / 7. The cap is always five minimum wages, whatever the category. Example: a
  ''' daily salary of 350 and 4 hours give 400.
  ''' </summary>
  Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
    Dim nSalario As Double
    Dim nReturn(4) As Double
    Dim nSMenterior As Double
    Try
      With mTRABAJADOR
        With mPERIODO
          If Horas > 0 Then

            nSalario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            nSMenterior = nSalario * 5
            nReturn(0) = mTRABAJADOR.SueldoDiario / 7 * 2 * Horas
            If mTRABAJADOR.SueldoDiario <= nSalario Then
              nReturn(1) = nReturn(0)
              nReturn(3) = nReturn(0)
            Else
              If nReturn(0) / 2 <= nSMenterior Then
                nReturn(1) = nReturn(0) / 2
                nReturn(2) = nReturn(0) / 2
                nReturn(3) = nReturn(0) / 2
              Else
                nReturn(1) = nSMenterior
                nReturn(2) = nReturn(0) - nSMenterior
                nReturn(3) = nSMenterior
              End If
            End If

            If AcumEx + nReturn(3) > nSMenterior Then
              nReturn(1) = nSMenterior - AcumEx
              If nReturn(1) < 0 Then nReturn(1) = 0
              nReturn(2) = nReturn(0) - nReturn(1)
              nReturn(3) = nSMenterior
            Else
              nReturn(3) = AcumEx + nReturn(3)
            End If

          End If
        End With
        Return nReturn
      End With
    Catch ex As Exception
      MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Pays rest days at twice the daily salary, with an exempt cap of minimum wage * 5 * nExentos.
  ''' Example: a minimum of 250 and nExentos 3 give a cap of 3750. The half-exempt split and the
  ''' AcumEx capping work as in the double-hours helper.
  ''' </summary>
  Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
    Dim nSalario As Double
    Dim nReturn(4) As Double
    Dim nSMenterior As Double

    Try
      With mTRABAJADOR
        With mPERIODO
          If Dias > 0 Then
            nSalario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            nSMenterior = nSalario * 5 * nExentos
            nReturn(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
            If mTRABAJADOR.SueldoDiario <= nSalario Then
              nReturn(1) = nReturn(0)
              nReturn(3) = nReturn(0)
            Else
              If nReturn(0) / 2 <= nSMenterior Then
                nReturn(1) = nReturn(0) / 2
                nReturn(2) = nReturn(0) / 2
                nReturn(3) = nReturn(0) / 2
              Else
                nReturn(1) = nSMenterior
                nReturn(2) = nReturn(0) - nSMenterior
                nReturn(3) = nSMenterior
              End If
            End If
            If AcumEx + nReturn(3) > nSMenterior Then
              nReturn(1) = nSMenterior - AcumEx
              If nReturn(1) < 0 Then nReturn(1) = 0
              nReturn(2) = nReturn(0) - nReturn(1)
              nReturn(3) = nSMenterior
            Else
              nReturn(3) = AcumEx + nReturn(3)
            End If
          End If
        End With
        Return nReturn
      End With
    Catch ex As Exception
      MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Pays holiday days at twice the daily salary, with the same half-exempt split and AcumEx
  ''' capping as the other helpers, but it derives its own day multiplier for the cap.
  ''' </summary>
  Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
    Dim nSalario As Double
    Dim nReturn(4) As Double
    Dim nSMenterior As Double
    Try
      With mTRABAJADOR
        With mPERIODO
          If Dias > 0 Then
            nSalario = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' nExentos is replaced by Dias rounded up to a whole day (1.5 gives 2, 2 stays 2), so
            ' the value passed in by the caller has no effect. With minimum 250 and 1.5 days, the
            ' cap is 2500.
            nExentos = CDbl(IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias))))
            nSMenterior = nSalario * 5 * nExentos
            nReturn(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
            If mTRABAJADOR.SueldoDiario <= nSalario Then
              nReturn(1) = nReturn(0)
              nReturn(3) = nReturn(0)
            Else
              If nReturn(0) / 2 <= nSMenterior Then
                nReturn(1) = nReturn(0) / 2
                nReturn(2) = nReturn(0) / 2
                nReturn(3) = nReturn(0) / 2
              Else
                nReturn(1) = nSMenterior
                nReturn(2) = nReturn(0) - nSMenterior
                nReturn(3) = nSMenterior
              End If
            End If
            If AcumEx + nReturn(3) > nSMenterior Then
              nReturn(1) = nSMenterior - AcumEx
              If nReturn(1) < 0 Then nReturn(1) = 0
              nReturn(2) = nReturn(0) - nReturn(1)
              nReturn(3) = nSMenterior
            Else
              nReturn(3) = AcumEx + nReturn(3)
            End If
          End If
        End With
        Return nReturn
      End With
    Catch ex As Exception
      MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Concept 10A is fully taxable: the captured amount is used if there is one, otherwise the
  ''' existing Total, and the result is added to PGR1.
  ''' </summary>
  Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
        .Item("PGR1").Total += .Item("10A").Total
        .Item("10A").Exento = 0
        .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
    End Try
  End Function

End Class
