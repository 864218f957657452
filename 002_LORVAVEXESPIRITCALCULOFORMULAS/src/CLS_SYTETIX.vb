' Computes payroll concept amounts for one mTRABAJADOR in one mPERIODO by writing Total, Exento
' and Gravado into entries of the shared mCONCEPTOS collection, looked up by string key. Most p_
' methods follow one pattern. When the entry is Capturado, they take a captured value (Cap1, Cap2
' or Cap3). Otherwise they multiply a day count, read from the Total of another entry, by
' mTRABAJADOR.SueldoDiario. Those other entries must already hold their values, and p_05 and p_12
' add into DNETO and PGR1, so the caller must run these methods in order and only once per
' calculation. The SUB_ helpers return Double arrays that split one amount into total, exempt and
' taxed parts against a cap built from gPARAMS02.
Imports CONSOFT.CORE.DAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CONSOFT.CORE.FUNCTIONS
Imports LORVAVEX.ESPIRIT.CALCULOS
Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_SYTETIX 'FROM PELDADOR
    Implements I_FORMULARIO

#Region "P_01 - Sueldo semanal"
    ''' <summary>
    ''' Sets SUNE, then picks the 01 total from one of three paths: captured values, DVIG days times
    ''' SueldoDiario, or the validity-based daily amount from the worker's movements. Exento is then
    ''' zeroed, so the whole amount is taxed.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' SUNE is refreshed on every call, whatever branch 01 takes below. Its
                        ' value comes from GetTotalPagoReversa keyed by trimmed company, period
                        ' and worker codes.
                        .Item("SUNE").Total = CLS_TRABAJADORc.GetTotalPagoReversa(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.Clave.Trim.Trim, mTRABAJADOR.Clave.Trim)
                        ' A captured 01 uses the first non-zero of Cap1 then Cap2. Cap3 is not
                        ' consulted, and both at zero gives a total of 0.
                        If .Item("01").Capturado Then
                            'primero checar si pago es ch1, si no es ch1 checar ch2
                            If .Item("01").Cap1 <> 0 Then
                                .Item("01").Total = .Item("01").Cap1
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else
                            ' With DVIG captured, Cap1 records the day count and Total is days
                            ' times SueldoDiario. For example, 7 days at 200 gives 1400.
                            If .Item("DVIG").Capturado Then
                                .Item("01").Cap1 = .Item("DVIG").Total
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            Else
                                ' Cap1 takes the DVIG days here too, so it still shows the day
                                ' count even when the validity path below replaces the amount.
                                .Item("01").Cap1 = .Item("DVIG").Total
                                ' LoadKardexBasico runs before the validity check, so
                                ' GetValidaSueldosVigenciaMovimiento works on the freshly loaded
                                ' movement data.
                                mTRABAJADOR.LoadKardexBasico()
                                ' "And" does not short-circuit, so the validation call runs even
                                ' when modo is not "N". The validity amount is used only when both
                                ' conditions hold.
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                    ' Total is read from vig_sueldo_diario, which the preceding
                                    ' MovimientoEnPeriodoActualVigenciasSueldoDiario call is
                                    ' expected to fill.
                                    .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    ' On this fallback path only, SDN is also set to
                                    ' SueldoMensual. The validity path leaves SDN untouched.
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                    .Item("SDN").Total = mTRABAJADOR.SueldoMensual
                                End If
                            End If
                        End If
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    End With
                End With
            End With


        Catch ex As Exception
            ' The exception is shown and not rethrown, so the calculation carries on. Any concept
            ' values already written before the failure stay in mCONCEPTOS.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 01C takes Cap1 as the amount. Otherwise the amount is gPARAMS02.SalarioMinimoDf
    ''' times the DVIG days, for example 150 × 7 = 1050, and all of it is taxed.
    ''' </summary>
    Public Function p_01C_Sueldo_Contingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("01C").Capturado Then
                            .Item("01C").Total = .Item("01C").Cap1
                        Else
                            .Item("01C").Total = gPARAMS02.SalarioMinimoDf * .Item("DVIG").Total
                        End If
                        .Item("01C").Exento = 0
                        .Item("01C").Gravado = .Item("01C").Total - .Item("01C").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01C_Sueldo_Contingencia : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P_02 - Septimo Dia"
    ''' <summary>
    ''' The first non-zero of Cap1, Cap2, Cap3 becomes the total. When 02 is not captured, Total
    ''' keeps whatever value it already holds, and only Exento and Gravado are recalculated from it.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'SOLO SE IMPORTA
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

#End Region
#Region "P_02P - Permiso Paternidad"
    ''' <summary>
    ''' A captured 02P uses Cap1 directly as the amount. Otherwise DPXP holds the day count, which
    ''' is copied to Cap1 and multiplied by SueldoDiario. The default indexer mCONCEPTOS("DPXP")
    ''' reaches the same entry as Item("DPXP").
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    .Total = .Cap1
                Else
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

#Region "P_03 - COMISIONES"
    ''' <summary>
    ''' Same selection as 02: the first non-zero captured value wins, all zeros give 0, and an
    ''' uncaptured entry keeps its existing Total.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("03")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'SOLO SE IMPORTA
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_Comisiones : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P_04 - Fondo Ahorro"
    ''' <summary>
    ''' A captured 04 is Cap1 scaled by gPARAMS02.CuartosExtras. For example, Cap1 500 with
    ''' CuartosExtras 3 gives 1500. Uncaptured, the existing Total is kept and fully taxed.
    ''' </summary>
    Public Function p_04_FondoAhorroDic(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'REPARTIDO EN 3 SEMANAS POR EL MOMENTO METER EN LA TERCERA OJO
            With mCONCEPTOS.Item("04")
                If .Capturado Then
                    .Total = .Cap1 * gPARAMS02.CuartosExtras
                Else
                    'SOLO SE IMPORTA
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_FondoAhorroDic : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P_05 - Dias Pendientes PERIODO ANTERIOR"
    ''' <summary>
    ''' A captured 05 uses Cap1 as the amount. Otherwise the method derives pending days into DPEND,
    ''' prices them at SueldoDiario and adds the days to DNETO. Because every uncaptured path does
    ''' that addition, a second call in the same calculation counts the days twice.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("05")
                If .Capturado Then
                    .Total = .Cap1
                    .Exento = 0
                    .Gravado = .Total - .Exento
                Else
                    If .Capturado Then
                        mCONCEPTOS("DPEND").Total = .Cap1
                        mCONCEPTOS("DNETO").Total += mCONCEPTOS("DPEND").Total
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        ' Days are recomputed only for a worker with no perceptions in the prior
                        ' period whose last movement is "A" or "R". Every other worker is priced
                        ' on whatever DPEND already holds.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DPEND counts the days from the last movement to the start of the
                                ' current period. For example, a movement on the 10th and a period
                                ' starting on the 15th give 5 days, which at SueldoDiario 200 is
                                ' 1000.
                                mCONCEPTOS("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after the current period start makes DateDiff
                                ' negative, and this clamps the count to zero days instead of
                                ' producing a deduction.
                                If mCONCEPTOS("DPEND").Total < 0 Then
                                    mCONCEPTOS("DPEND").Total = 0
                                End If
                                .Cap1 = mCONCEPTOS("DPEND").Total
                                .Total = mCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                            Else
                                ' The movement falls outside the prior period range, so no days
                                ' are derived here. The existing DPEND value is priced as it
                                ' stands.
                                .Cap1 = mCONCEPTOS("DPEND").Total
                                .Total = mCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                            ' DNETO accumulates the pending days for this branch. The
                            ' non-qualifying branch below does the same addition.
                            mCONCEPTOS("DNETO").Total += mCONCEPTOS("DPEND").Total
                        Else
                            .Cap1 = mCONCEPTOS("DPEND").Total
                            .Total = mCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS("DNETO").Total += mCONCEPTOS("DPEND").Total
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientes : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_06 - Faltas"
    ''' <summary>
    ''' A captured 06 takes Cap1 as entered, sign included. Otherwise the DAUS days become a
    ''' negative amount: 2 days at 200 gives -400. Gravado is therefore negative too, reducing the
    ''' taxed base.
    ''' </summary>
    Public Function p_06_Faltas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("06")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS("DAUS").Total
                    .Total = mCONCEPTOS("DAUS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_Faltas : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' A captured 06A takes the first non-zero of Cap1, Cap2, Cap3. Otherwise the DIPE days are
    ''' priced at SueldoDiario and negated, so the concept subtracts pay.
    ''' </summary>
    Public Function p_06A_PermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("06A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIPE").Total
                    .Total = mCONCEPTOS("DIPE").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_PermisoSinGoce : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The DICG days are priced at SueldoDiario with no sign change, unlike 06, 06A and 06C. This
    ''' leaves a positive amount that is fully taxed.
    ''' </summary>
    Public Function p_06B_PermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("06B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DICG").Total
                    .Total = mCONCEPTOS("DICG").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06B_PermisoConGoce : " & ex.Message)
        End Try
    End Function
#Region "P_06C - Suspension"
    ''' <summary>
    ''' A captured 06C takes Cap1 as the amount. Otherwise the DIASS days times SueldoDiario are
    ''' negated. For example, 3 days at 200 gives -600.
    ''' </summary>
    Public Function p_06C_Suspension(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS.Item("06C")
                        If .Capturado Then
                            .Total = .Cap1
                        Else
                            .Cap1 = mCONCEPTOS("DIASS").Total
                            .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_06C_Suspension : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_07 - Incapacidades"
    ''' <summary>
    ''' Writes the 02B entry rather than a 07 key. Uncaptured, the DINCAP days are priced at
    ''' SueldoDiario and negated.
    ''' </summary>
    Public Function p_07_IncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    .Total = .Cap1

                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_IncapacidadGeneral : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the 02C entry. Uncaptured, the DIASM days times SueldoDiario are negated, so 4 days
    ''' at 250 give -1000.
    ''' </summary>
    Public Function p_07B_IncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07B_IncapacidadMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the 02D entry. Uncaptured, the DIAST days are priced at SueldoDiario and made
    ''' negative.
    ''' </summary>
    Public Function p_07C_IncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07C_IncapacidadRiesgo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_10 - Horas Extras"
    ''' <summary>
    ''' Overridable, so a derived class may replace this logic. Nothing is touched when
    ''' mCONCEPTOSHrs is Nothing: the exit comes before the resets below, so earlier totals for 10,
    ''' EX10 and 11 survive that case.
    ''' </summary>
    Public Overridable Function p_10_HorasExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        'Si no hay horas extra pagadas
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try
            Dim i As Integer
            Dim Dias As Integer
            With mCONCEPTOS

                ' 10, EX10 and 11 are zeroed on every call that gets past the null check, so a
                ' non-captured 10 ends at 0. Entries 17 and 18 are not reset here.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0

                Dim _ItemHorasExtras As New CLS_TIEMPoEXTRA_COLLECTION
                Dim UMA_EXENTO_DOBLE As Double = 0

                ' A captured 10 takes Cap1 as the total and Cap3 as the exempt part, which is
                ' mirrored into EX10. For example, 1000 with 400 exempt leaves Gravado 600. Cap2
                ' is not read.
                If .Item("10").Capturado Then
                    .Item("10").Total = .Item("10").Cap1
                    .Item("10").Exento = .Item("10").Cap3
                    .Item("EX10").Total = .Item("10").Exento
                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                End If

                ' Entry 17 follows the same rule: Cap1 is the total, Cap3 the exempt part copied
                ' to EX17, and the rest is taxed.
                If .Item("17").Capturado Then
                    .Item("17").Total = .Item("17").Cap1
                    .Item("17").Exento = .Item("17").Cap3
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    .Item("EX17").Total = .Item("17").Exento

                End If

                ' Entry 18 splits the same way, with its exempt part copied to EX18.
                If .Item("18").Capturado Then
                    .Item("18").Total = .Item("18").Cap1
                    .Item("18").Exento = .Item("18").Cap3
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    .Item("EX18").Total = .Item("18").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

#Region "P_10 SUB_HORAS_EXTRAS_TRIPLES_01_"

    'SUB_HORAS_EXTRAS_TRIPLES_01_  (horas extra triples first paid hour)
    Public Overridable Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' A bound of 3 gives four slots, 0 to 3. Slot 0 holds the amount, slot 1 the exempt part
        ' and slot 2 the taxed part, and slot 3 is not set here.
        Dim ListMontos(3) As Double
        With mTRABAJADOR
            Try
                ' The hourly rate is SueldoDiario / 8, paid at three times per hour. For example,
                ' 240 / 8 = 30, then × 3 × 2 hours = 180. All of it goes to the taxed slot and
                ' slot 1 stays 0.
                ListMontos(0) = (.SueldoDiario / 8) * 3 * Horas
                'todo va gravado
                ListMontos(2) = ListMontos(0)
                ListMontos(2) = ListMontos(0)
                Return ListMontos

            Catch ex As Exception
                ' After this message the function returns Nothing, so a caller indexing the array
                ' would fail.
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            End Try
        End With
    End Function


#End Region
#Region "P_10 SUB_HORAS_EXTRAS_DOBLES_P"

    ''' <summary>
    ''' Splits double-paid overtime hours into exempt and taxed parts. MontoAnterior is exemption
    ''' already used, which this split subtracts from the cap.
    ''' </summary>
    Public Overridable Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                   ByVal mPERIODO As CLS_PERIODO,
                                                                   ByVal Horas As Double,
                                                                   ByVal MontoAnterior As Double,
                                                                   ByVal nExentos As Integer,
                                                                   ByVal AplicaUMA As String) As Double()
        Dim ListMontos(3) As Double
        With mTRABAJADOR
            With mPERIODO
                Try
                    Dim TopeExento As Double
                    Dim SDIReferenciaExencion As Double
                    ' Only an exact "SI" after trimming selects UMA_Diario; any other text falls
                    ' back to SalarioMinimoDf. IIf evaluates both parameter reads before choosing.
                    SDIReferenciaExencion = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap is five times the reference, times nExentos. For example, a
                    ' reference of 100 and nExentos of 2 give 1000.
                    TopeExento = (SDIReferenciaExencion * 5) * nExentos
                    ' The hourly rate is SueldoDiario / 8, paid double. For example, 240 / 8 × 2 ×
                    ' 3 hours = 180.
                    ListMontos(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                    ' A daily wage at or below the reference makes the whole amount exempt. Slot 2
                    ' stays 0, and MontoAnterior and the cap are not applied.
                    If mTRABAJADOR.SueldoDiario <= SDIReferenciaExencion Then
                        ListMontos(1) = ListMontos(0)
                    Else
                        ' Above the reference, half of the amount is exempt up to what is left of
                        ' TopeExento after MontoAnterior, and the rest is taxed. For example, with
                        ' no MontoAnterior, an amount of 300 with a cap of 1000
                        ' splits 150 / 150. An amount of 3000 with the same cap splits 1000 /
                        ' 2000.
                        If (ListMontos(0) / 2) + MontoAnterior <= TopeExento Then
                            ListMontos(1) = (ListMontos(0) / 2)
                            ListMontos(2) = ListMontos(0) / 2
                        Else
                            ' The exempt part takes only what remains of the cap and the taxed
                            ' part takes the rest, so the two still sum to slot 0. For example,
                            ' cap 1000, MontoAnterior 800 and amount 600 give 200 exempt and 400
                            ' taxed.
                            ListMontos(1) = TopeExento - MontoAnterior
                            ListMontos(2) = (ListMontos(0) - TopeExento + MontoAnterior)
                        End If
                    End If
                    Return ListMontos

                Catch ex As Exception
                    MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
                End Try
            End With
        End With
    End Function

#End Region
#Region "P_10 SUB_DESCANSO"
    ''' <summary>
    ''' p_10 - HORAS DE DESCANSO POR SEPTIMO LABORADO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <returns>DOBLES GRAVADAS / DOBLES EXENTADAS / TOTAL PERCEPCION</returns>
    Public Overridable Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal Dias As Double,
                                                       ByVal MontoAnterior As Double,
                                                       ByVal nExentos As Double,
                                                       ByVal AplicaUMA As String) As Double()
        ' Slot 0 is the amount, slot 1 the exempt part and slot 2 the taxed part, in that order in
        ' the array.
        Dim ListMontos(3) As Double
        With mTRABAJADOR
            With mPERIODO
                Try
                    Dim TopeExento As Double
                    Dim SDIReferenciaExencion As Double
                    ' The reference rate and cap come from the same "SI" test and five-times rule
                    ' as the overtime split.
                    SDIReferenciaExencion = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    TopeExento = (SDIReferenciaExencion * 5) * nExentos
                    ' Each day is paid at twice SueldoDiario. For example, 1 day at 200 gives 400,
                    ' which with a reference of 150 and room under the cap splits 200 exempt and
                    ' 200 taxed.
                    ListMontos(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                    If mTRABAJADOR.SueldoDiario <= SDIReferenciaExencion Then
                        ListMontos(1) = ListMontos(0)
                    Else
                        If (ListMontos(0) / 2) + MontoAnterior <= TopeExento Then
                            ListMontos(1) = (ListMontos(0) / 2)
                            ListMontos(2) = ListMontos(0) / 2
                        Else
                            ' Once half the amount plus MontoAnterior passes the cap, only the
                            ' remaining room is exempt and the excess over it is taxed.
                            ListMontos(1) = TopeExento - MontoAnterior
                            ListMontos(2) = ListMontos(0) - TopeExento + MontoAnterior
                        End If
                    End If
                    Return ListMontos

                Catch ex As Exception
                    MessageBox.Show("SUB_DESCANSO_( : " & ex.Message)
                End Try
            End With
        End With
    End Function
#End Region
#Region "P_10 SUB_FESTIVO"
    ''' <summary>
    ''' Uses the same two-times daily pay and the same cap-limited half exemption as SUB_DESCANSO_.
    ''' The array layout is the same: amount, exempt, taxed.
    ''' </summary>
    Public Overridable Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal Dias As Double,
                                                       ByVal MontoAnterior As Double,
                                                       ByVal nExentos As Double,
                                                       ByVal AplicaUMA As String) As Double()
        Dim ListMontos(3) As Double
        With mTRABAJADOR
            With mPERIODO
                Try
                    Dim TopeExento As Double
                    Dim SDIReferenciaExencion As Double
                    SDIReferenciaExencion = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    TopeExento = (SDIReferenciaExencion * 5) * nExentos
                    Dim Sueldo_Diario As Double
                    ' The local copy of SueldoDiario prices the days, while the threshold test
                    ' below still reads the property itself.
                    Sueldo_Diario = mTRABAJADOR.SueldoDiario
                    ListMontos(0) = (Sueldo_Diario * 2) * Dias
                    If mTRABAJADOR.SueldoDiario <= SDIReferenciaExencion Then
                        ListMontos(1) = ListMontos(0)
                    Else
                        If (ListMontos(0) / 2) + MontoAnterior <= TopeExento Then
                            ListMontos(1) = (ListMontos(0) / 2)
                            ListMontos(2) = ListMontos(0) / 2
                        Else
                            ' For example, cap 500, MontoAnterior 300 and 2 days at 200 (amount
                            ' 800): half is 400, and 400 + 300 exceeds 500. That gives 200 exempt
                            ' and 600 taxed.
                            ListMontos(1) = TopeExento - MontoAnterior
                            ListMontos(2) = ListMontos(0) - TopeExento + MontoAnterior
                        End If
                    End If
                    Return ListMontos

                Catch ex As Exception
                    MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
                End Try
            End With
        End With
    End Function

#End Region
#End Region

#Region "P_12 - BONO DE PRODUCTIVIDAD"
    'PRIMERA QUINCENA = PGR1 ; SEGUNDA QUINCENA = PGR2
    Public Function p_12_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first non-zero of Cap1 then Cap2 becomes the 12 total, and Cap3 is ignored. When 12
        ' is not captured, its existing Total is kept.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("12").Capturado Then
                            If .Item("12").Cap1 <> 0 Then
                                .Item("12").Total = .Item("12").Cap1
                            ElseIf .Item("12").Cap2 <> 0 Then
                                .Item("12").Total = .Item("12").Cap2
                            Else
                                .Item("12").Total = 0
                            End If
                        Else
                            'No se captura
                        End If
                        .Item("12").Exento = 0
                        .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                        ' PGR1 is added to on every call, captured or not, so it accumulates
                        ' across concepts. Calling this twice in one calculation doubles the
                        ' contribution.
                        .Item("PGR1").Total += .Item("12").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_13 - Gratificaciones"
    ''' <summary>
    ''' A non-zero Cap1 is treated as a count priced at twice SueldoDiario. For example, 3 at
    ''' SueldoDiario 200 gives 1200. Cap2 and Cap3 are taken as ready amounts.
    ''' </summary>
    Public Function p_13_Gratificaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("13")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'SOLO SE IMPORTA
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_Gratificaciones : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_14 - Retroactivo"
    ''' <summary>
    ''' The first non-zero captured value becomes the total. Uncaptured, the existing Total is kept
    ''' and fully taxed.
    ''' </summary>
    Public Function p_14_RetroActivo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("14")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'SIN PROGRAMACION
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RetroActivo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P_16 - Compensaciones"
    ''' <summary>
    ''' Same captured-value selection. An uncaptured 16 keeps its existing Total, and Exento is
    ''' zeroed either way.
    ''' </summary>
    Public Function p_16_Compensaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("16")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'NO SE CAPTURA ERA UNA PRESTACION
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_Compensaciones : " & ex.Message)
        End Try
    End Function
#End Region

End Class
