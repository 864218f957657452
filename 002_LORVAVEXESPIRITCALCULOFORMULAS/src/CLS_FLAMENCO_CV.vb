' Calculates payroll perception concepts for one worker: base salary, paternity leave, annual
' bonus, extra rooms, pending days, commissions, and overtime with holiday and rest-day pay. Each
' formula reads captured values (Capturado, Cap1–Cap3) and the worker's daily salary, and writes
' its results into the shared concept collection rather than returning them. Most formulas also
' add their total to the PGR1 accumulator, and the overtime formula adds exempt amounts to EXEN.
' The overtime helpers return four-slot arrays, read as slot 0 total, slot 1 exempt and slot 2
' taxable. Errors are shown in a message box and the method returns without finishing its writes.
Imports ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ESPIRIT.CLS_CONSTANTES_DE_NOMINA

Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO

#Region "01_SUELDO"
    ''' <summary>
    '''   01_SUELDO
    '''   Con base a la capetura como total los días que le corresponden 
    ''' de salario ordinario.
    '''   El indicador tip_sue se utiliza para saber cuándo se está  haciendo un ajuste,
    ''' y mandar el sueldo actualizado del periodo (ya que el ajuste es de la nómina del día anterior.
    '''</summary>
    '''<param name="mTRABAJADOR" type="ESPIRIT.CLS_TRABAJADORc">
    '''    <para>
    '''   Objeto Trabajador
    '''    </para>
    '''</param>
    '''<param name="mPERIODO" type="ESPIRIT.CLS_PERIODO">
    '''    <para>
    '''   Objeto Periodo
    '''    </para>
    '''</param>
    '''<param name="mCONCEPTOS" type="ESPIRIT.CLS_COLLECTION_CONCEPTOS">
    '''    <para>
    '''   Objeto Conceptos
    '''    </para>
    '''</param>
    '''<param name="modo" type="System.String">
    '''    <para>
    '''   Modo
    '''    </para>
    '''   Type: System.String
    '''</param>
    '''<returns>Object</returns>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String) As Object
        ' On any exception the message box is shown and the remaining assignments are skipped, so
        ' concept "01" can be left partly updated.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' A captured "01" is read in one of two ways. A nonzero Cap1 is a day
                        ' count, which is copied to DVIG and priced at the daily salary. Otherwise
                        ' a nonzero Cap2 is taken as the finished amount.
                        If mCONCEPTOS.Item("01").Capturado Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("01").Cap1
                                ' Example: SueldoDiario 350 and Cap1 7 days gives Total 2450, and
                                ' DVIG.Total becomes 7.
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        Else
                            ' When "01" is not captured, the day count comes from DVIG. A captured
                            ' DVIG is priced directly at the current daily salary.
                            If mCONCEPTOS.Item("DVIG").Capturado Then
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            Else
                                ' Cap1 is set from DVIG before the kardex is loaded, so the
                                ' fallback multiplication below has the day count ready.
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                mTRABAJADOR.LoadKardexBasico()
                                ' .TipoNomina resolves against the innermost With, mPERIODO.
                                ' Because And does not short-circuit,
                                ' GetValidaSueldosVigenciaMovimiento runs even when modo is not
                                ' "N".
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), .TipoNomina.ToString.Trim()) And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())
                                    ' Here the total is vig_sueldo_diario as set by the previous
                                    ' call, not that value multiplied by the day count.
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                                End If
                            End If
                        End If
                        ' Salary is treated as fully taxable, so Gravado always equals Total.
                        ' Unlike most formulas below, this one adds nothing to PGR1.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "02P_PermisoPaternidad"
    ''' <summary>
    ''' Paternity leave, concept "02P". A captured nonzero Cap1 is used as the amount itself.
    ''' Without a capture, the DPXP day count is stored in Cap1 and priced at the daily salary, for
    ''' example 5 days at 300 gives 1500. Exento is zero, so the whole total is taxable.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 records the day count taken from DPXP, so the day count stays next to
                    ' the priced total.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

#End Region

#Region "03_BONIFICACION_ANUAL"

    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 and Cap3 becomes the total. If all three are
                ' zero, Total keeps whatever value it already had.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' No method in this class resets PGR1; it is only added to. Running a formula
                ' twice for the same worker without a reset elsewhere adds its total twice.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "04_CUARTOS_EXTRAS"

    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' Only a captured, nonzero Cap1 recalculates the total. Otherwise Total keeps its
                ' previous value, and that value is still added to PGR1.
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Cap1 is a quantity multiplied by the CuartosExtras parameter. For
                        ' example, 3 with a parameter of 50 gives 150.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "04A_BINIFICACION_ANUAL"

    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                ' For "04A", a captured Cap1 is the amount itself, with no multiplier.
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "05_DIAS_PENDIENTES"

    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                ' Pending days come from a captured nonzero DPEND.Cap1 when there is one.
                ' Otherwise they are derived from the worker's last movement.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' The derivation applies only when the worker had no perceptions in the
                    ' previous period, the last movement code is "A" or "R", and its date falls
                    ' inside the previous period's start and end dates.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And
                        (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                            mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff counts the days from the movement date to the current
                            ' period's first day. Example: a movement on the 10th with the period
                            ' starting on the 15th gives 5 days, priced at SueldoDiario for "05".
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' A captured "05" overrides everything above: its Cap2 becomes the total. Cap1 may
                ' still hold the derived day count.
                If .Item("05").Capturado Then
                    .Item("05").Total = .Item("05").Cap2
                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "06_COMISIONES"

    Public Function p_06_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Same first-nonzero rule over Cap1, Cap2 and Cap3 as the annual bonus. If all
                ' three are zero, the previous Total is kept.
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "10_HORAS_EXTRAS"
    ''' <summary>
    ''' Prices overtime hours as double and triple time, holidays as concept "17" and rest days as
    ''' concept "18". It first adds up all time records, then uses either the current-period fields
    ''' or the prior-period fields, depending on IsSemanaTrunca. The exempt part of each concept
    ''' goes to EX10, EX17 and EX18, which are then summed into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' With no time collection, the method exits before resetting anything, so concepts "10"
        ' and "11" keep their previous values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            oCONCEPTOS.Item("10").Cap1 = 0
            oCONCEPTOS.Item("10").Total = 0
            oCONCEPTOS.Item("EX10").Total = 0
            Dim nCap11 As Double = 0
            ' A captured triple-hour count is saved before "11" is cleared, because the reset
            ' below would wipe Cap1. A nonzero saved value later replaces the computed triple
            ' hours.
            If oCONCEPTOS.Item("11").Capturado Then nCap11 = oCONCEPTOS.Item("11").Cap1
            oCONCEPTOS.Item("11").Cap1 = 0
            oCONCEPTOS.Item("11").Total = 0
            oCONCEPTOS.Item("BIMS").Total = 0

            ' All time records are added into one object. ClavePeriodo and Semana end up holding
            ' the values from the last record in the collection.
            Dim oTIEMPOEXTRA As New CLS_TIEMPoEXTRA
            Dim nRegistros As Integer = 0
            For Each oTiempoE As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                With oTiempoE
                    oTIEMPOEXTRA.DescansoActuales += .DescansoActuales
                    oTIEMPOEXTRA.DescansoAnteriores += .DescansoAnteriores
                    oTIEMPOEXTRA.DescansoTotal += .DescansoTotal
                    oTIEMPOEXTRA.FestivoActual += .FestivoActual
                    oTIEMPOEXTRA.FestivoAnteriores += .FestivoAnteriores
                    oTIEMPOEXTRA.FestivoTotal += .FestivoTotal
                    oTIEMPOEXTRA.HorasExtraActuales += .HorasExtraActuales
                    oTIEMPOEXTRA.HorasExtraAnteriores += .HorasExtraAnteriores
                    oTIEMPOEXTRA.HorasExtraTotales += .HorasExtraTotales
                    oTIEMPOEXTRA.ClavePeriodo = .ClavePeriodo
                    ' Total is borrowed as a counter. It goes up each time Semana differs from the
                    ' previous record's Semana. The first record is not counted.
                    oTIEMPOEXTRA.Total += IIf(nRegistros > 0 AndAlso oTIEMPOEXTRA.Semana <> .Semana, 1, 0)
                    oTIEMPOEXTRA.Semana = .Semana
                    nRegistros += 1
                End With
            Next

            Dim nExentos As Double
            Dim MontoAnterior1 As Double = 0
            ' The first 18 extra hours are paid double. Any hours beyond that are paid triple.
            Dim nHorasActs As Integer = 18
            Dim MontoTriple As Double
            Dim TotalGrav As Double
            Dim OrdinariosSem1 As Double
            ' If Semana changed at least once across the records, two weekly exemption caps are
            ' allowed; otherwise one. Total is then cleared, because it held only the week-change
            ' count.
            Dim nCSemanales As Double = IIf(oTIEMPOEXTRA.Total > 0, 2, 1)
            Dim Monto() As Double
            Dim MontoAnterior2 As Double
            Dim Monto1() As Double
            Dim Horas As Double
            Dim Descansos() As Double
            Dim Dias As Double
            Dim Monto2(3) As Double
            oTIEMPOEXTRA.Total = 0
            With oTIEMPOEXTRA
                ' A week that is not truncated is priced from the current-period fields (Actuales,
                ' Actual). A truncated week uses the prior-period fields (Anteriores) in the
                ' branch below.
                If Not .IsSemanaTrunca Then
                    ' Example: 20 current hours gives 18 hours to "10" at double time and 2 hours
                    ' to "11" at triple time, unless a captured count in nCap11 replaces the 2.
                    If .HorasExtraActuales > nHorasActs Then
                        Horas = nHorasActs
                        Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, nCSemanales, oCONCEPTOS("10").Exento_UMA)
                        oCONCEPTOS.Item("10").Cap1 += Horas
                        oCONCEPTOS.Item("10").Total += Monto(0)
                        oCONCEPTOS.Item("EX10").Total += Monto(1)
                        oCONCEPTOS.Item("PGR1").Total += Monto(2)
                        oCONCEPTOS.Item("10").Exento += Monto(1)
                        oCONCEPTOS.Item("10").Gravado = oCONCEPTOS.Item("10").Total - oCONCEPTOS.Item("10").Exento
                        Horas = .HorasExtraActuales - nHorasActs
                        If nCap11 <> 0 Then Horas = nCap11
                        Monto1 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                        oCONCEPTOS.Item("11").Cap1 += Horas
                        oCONCEPTOS.Item("11").Total += Monto1(0)
                        oCONCEPTOS.Item("PGR1").Total += Monto1(2)
                        oCONCEPTOS.Item("11").Exento = 0
                        oCONCEPTOS.Item("11").Gravado = oCONCEPTOS.Item("11").Total - oCONCEPTOS.Item("11").Exento
                    Else
                        Horas = .HorasExtraActuales
                        Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, nCSemanales, oCONCEPTOS("10").Exento_UMA)
                        oCONCEPTOS.Item("10").Cap1 += Horas
                        oCONCEPTOS.Item("10").Total += Monto(0)
                        oCONCEPTOS.Item("EX10").Total += Monto(1)
                        oCONCEPTOS.Item("PGR1").Total += Monto(2)
                        oCONCEPTOS.Item("10").Exento += Monto(1)
                        oCONCEPTOS.Item("10").Gravado = oCONCEPTOS.Item("10").Total - oCONCEPTOS.Item("10").Exento
                        If nCap11 <> 0 Then
                            Horas = nCap11
                            Monto1 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            oCONCEPTOS.Item("11").Cap1 += Horas
                            oCONCEPTOS.Item("11").Total += Monto1(0)
                            oCONCEPTOS.Item("PGR1").Total += Monto1(2)
                            oCONCEPTOS.Item("11").Exento = 0
                            oCONCEPTOS.Item("11").Gravado = oCONCEPTOS.Item("11").Total - oCONCEPTOS.Item("11").Exento
                        End If
                    End If
                    ' A nonzero "17".Cap2 becomes the holiday total as a fixed amount. The exempt
                    ' and taxable split still comes from SUB_FESTIVO_, priced on FestivoActual
                    ' days.
                    If oCONCEPTOS.Item("17").Cap2 <> 0 Then
                        Dias = .FestivoActual
                        Monto2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, Monto(1), nCSemanales, oCONCEPTOS.Item("17").Exento_UMA)
                        oCONCEPTOS.Item("17").Total = oCONCEPTOS.Item("17").Cap2
                        oCONCEPTOS.Item("EX17").Total += Monto2(1)
                        oCONCEPTOS.Item("PGR1").Total += Monto2(2)
                        oCONCEPTOS.Item("17").Exento += Monto2(1)
                        oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento
                    Else
                        Dias = .FestivoActual
                        Monto2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, Monto(1), nCSemanales, oCONCEPTOS.Item("17").Exento_UMA)
                        oCONCEPTOS.Item("17").Cap1 += Dias
                        oCONCEPTOS.Item("17").Total += Monto2(0)
                        oCONCEPTOS.Item("EX17").Total += Monto2(1)
                        oCONCEPTOS.Item("PGR1").Total += Monto2(2)
                        oCONCEPTOS.Item("17").Exento += Monto2(1)
                        oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento
                    End If
                    Dias = .DescansoActuales

                    ' Rest days are priced by SUB_DESCANSO_ with the same weekly exemption cap,
                    ' nCSemanales.
                    Descansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, Monto(1) + Monto2(1), nCSemanales, oCONCEPTOS.Item("18").Exento_UMA)
                    oCONCEPTOS.Item("18").Cap1 += Dias
                    oCONCEPTOS.Item("18").Total += Descansos(0)
                    oCONCEPTOS.Item("EX18").Total += Descansos(1)
                    oCONCEPTOS.Item("PGR1").Total += Descansos(2)
                    oCONCEPTOS.Item("18").Exento += Descansos(1)
                    oCONCEPTOS.Item("18").Gravado = oCONCEPTOS.Item("18").Total - oCONCEPTOS.Item("18").Exento
                Else
                    ' In the truncated branch, each helper is called twice, and the second call
                    ' receives values from the first. Only the second call's results are added to
                    ' the concepts and to PGR1.
                    If .HorasExtraAnteriores > nHorasActs Then
                        Horas = nHorasActs
                        Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, nCSemanales, oCONCEPTOS("10").Exento_UMA)
                        MontoAnterior1 = Monto(0)
                        MontoAnterior2 = Monto(1)
                        nExentos = Monto(2)
                        Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, MontoAnterior2, nCSemanales, oCONCEPTOS("10").Exento_UMA)
                        oCONCEPTOS.Item("10").Cap1 += Horas
                        oCONCEPTOS.Item("10").Total += Monto(0)
                        oCONCEPTOS.Item("EX10").Total += Monto(1)
                        oCONCEPTOS.Item("PGR1").Total += Monto(2)
                        Horas = .HorasExtraAnteriores - nHorasActs
                        Monto1 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                        MontoTriple = Monto1(0)
                        TotalGrav = Monto1(1)
                        OrdinariosSem1 = Monto1(2)
                    Else
                        Horas = .HorasExtraAnteriores
                        Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, nCSemanales, oCONCEPTOS("10").Exento_UMA)
                        MontoAnterior1 = Monto(0)
                        MontoAnterior2 = Monto(1)
                        nExentos = Monto(2)
                        Monto = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, MontoAnterior2, nCSemanales, oCONCEPTOS("10").Exento_UMA)
                        oCONCEPTOS.Item("10").Cap1 += Horas
                        oCONCEPTOS.Item("10").Total += Monto(0)
                        oCONCEPTOS.Item("EX10").Total += Monto(1)
                        oCONCEPTOS.Item("PGR1").Total += Monto(2)
                    End If
                    ' A captured "17".Cap2 sets the holiday total, and no holiday exempt amount is
                    ' added in this branch.
                    If oCONCEPTOS.Item("17").Cap2 <> 0 Then
                        oCONCEPTOS.Item("17").Total = oCONCEPTOS.Item("17").Cap2
                    Else
                        Dias = .FestivoAnteriores
                        Monto2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, Monto(1), nCSemanales, oCONCEPTOS.Item("17").Exento_UMA)
                        MontoAnterior1 = Monto2(0)
                        MontoAnterior2 = Monto2(1)
                        nExentos = Monto2(2)
                        Monto2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, MontoAnterior1, nCSemanales, oCONCEPTOS.Item("17").Exento_UMA)
                        oCONCEPTOS.Item("17").Cap1 += Dias
                        oCONCEPTOS.Item("17").Total += Monto2(0)
                        oCONCEPTOS.Item("EX17").Total += Monto2(1)
                        oCONCEPTOS.Item("PGR1").Total += Monto2(2)
                    End If
                    Dias = .DescansoAnteriores
                    Descansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, Monto(1) + Monto2(1), nCSemanales, oCONCEPTOS.Item("18").Exento_UMA)
                    MontoAnterior1 = Descansos(0)
                    MontoAnterior2 = Descansos(1)
                    nExentos = Descansos(2)
                    Descansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, MontoAnterior1, nCSemanales, oCONCEPTOS.Item("18").Exento_UMA)
                    oCONCEPTOS.Item("18").Cap1 += Dias
                    oCONCEPTOS.Item("18").Total += Descansos(0)
                    oCONCEPTOS.Item("EX18").Total += Descansos(1)
                    oCONCEPTOS.Item("PGR1").Total += Descansos(2)
                End If


                ' EX10 is zeroed at the start of this method. EX17 and EX18 are not zeroed here,
                ' so their totals include any amounts they held on entry before being added to
                ' EXEN.
                oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX10").Total
                oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX17").Total
                oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX18").Total
            End With


        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Triple-time pay is SueldoDiario / 8 × 3 per hour. Slot 1 stays zero, so the whole amount
    ''' counts as taxable in slot 2. Example: SueldoDiario 400 and 2 hours gives 300. Zero or
    ''' negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            Dim Monto(3) As Double
            With mTRABAJADOR
                If Horas > 0 Then
                    Monto(0) = .SueldoDiario / 8 * 3 * Horas
                    Monto(2) = Monto(0)
                    Monto(2) = Monto(0)
                End If
            End With
            Return Monto
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double-time pay is SueldoDiario / 8 × 2 per hour. Half of it is exempt, up to a cap of five
    ''' daily base amounts per allowed week, where nExentos is the week count.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim SMD As Double
            Dim ExentoP As Double
            Dim Monto(3) As Double
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        ' The base for the cap is UMA_Diario when the concept is flagged
                        ' Exento_UMA. Otherwise it is the minimum daily wage.
                        SMD = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '.SM
                        ExentoP = SMD * 5 * nExentos
                        Monto(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' A worker earning at or below the minimum daily wage has the whole amount
                        ' exempt. Slot 2 stays zero, so nothing is added to PGR1.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Monto(1) = Monto(0)
                        Else
                            ' Example, assuming a base of 100 and one week: the cap is 500. Then 9
                            ' hours at SueldoDiario 400 gives 900, and half of that, 450, fits
                            ' under the cap, so 450 is exempt and 450 is taxable.
                            If Monto(0) / 2 <= ExentoP Then
                                Monto(1) = Monto(0) / 2
                                Monto(2) = Monto(0) / 2
                            Else
                                Monto(1) = ExentoP
                                Monto(2) = Monto(0) - ExentoP
                            End If
                        End If
                    End If
                End With
            End With
            Return Monto
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day pay is SueldoDiario × 2 per day, with the same half-exempt,
    ''' five-base-amounts-per-week rule as double-time overtime. Zero days return all zeros.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim SMD As Double
            Dim ExentoP As Double
            Dim Monto(3) As Double
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        SMD = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '.SM
                        ExentoP = SMD * 5 * nExentos
                        ' Example: 1 rest day at 400 gives 800. With a cap of 500, half of 800 is
                        ' 400, which is under the cap, so 400 is exempt and 400 is taxable.
                        Monto(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Monto(1) = Monto(0)
                        Else
                            If Monto(0) / 2 <= ExentoP Then
                                Monto(1) = Monto(0) / 2
                                Monto(2) = Monto(0) / 2
                            Else
                                Monto(1) = ExentoP
                                Monto(2) = Monto(0) - ExentoP
                            End If
                        End If
                    End If
                End With
            End With
            Return Monto
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Holiday pay is SueldoDiario × 2 per day. The exemption cap here is five base amounts per
    ''' holiday, not per week.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim SMD As Double
            Dim ExentoP As Double
            Dim Monto(3) As Double
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        SMD = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '.SM
                        ' The nExentos argument is replaced by the day count rounded up. For
                        ' example, 1.5 days allows 2 caps, and 2 days allows 2.
                        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        ExentoP = SMD * 5 * nExentos
                        Monto(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Monto(1) = Monto(0)
                        Else
                            If Monto(0) / 2 <= ExentoP Then
                                Monto(1) = Monto(0) / 2
                                Monto(2) = Monto(0) / 2
                            Else
                                Monto(1) = ExentoP
                                Monto(2) = Monto(0) - ExentoP
                            End If
                        End If
                    End If
                End With
            End With
            Return Monto
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
