' Computes individual payroll and settlement concepts for one worker and period, each identified
' by a code key in a shared concepts collection. Nearly every routine follows the same path: when
' the concept is captured, the first non-zero of Cap1, Cap2 and Cap3 becomes the Total, and
' otherwise a formula builds it from the worker's daily salary, the daily minimum wage, gPARAMS02
' parameters, accumulated balances and day-count concepts such as DVIG and DVAC. Each routine then
' splits Total into Exento and Gravado and adds to running aggregate concepts such as PGR1, PGR2,
' PERC, EXEN and EX44. Because those aggregates are shared and summed with +=, each routine must
' run exactly once per calculation. Day counts and concepts 01, 05, 20 and 03 must already hold
' their totals, and p_44 must run before p_44A. Exceptions are only shown in a message box and not
' rethrown, so the caller carries on with whatever values were assigned before the failure.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_GARDAZO
    'Implements I_FORMULARIO

    Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            Dim mCONCEPTO = mCONCEPTOS("33")
            ' SMDF comes from GetSalarioMinimo_, and twice its value is the ceiling on the daily
            ' salary used in both branches below.
            Dim SMDF As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            ' When captured, Cap1 is a number of days multiplied by the capped daily salary, while
            ' Cap2 and Cap3 are final amounts taken as they are. For example, with SMDF 200,
            ' SueldoDiario 500 and Cap1 12, the salary exceeds 400, so Total = 12 × 400 = 4800.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > SMDF * 2 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * (SMDF * 2)
                    Else
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' When not captured, Cap1 is overwritten with the settlement's PrimaAntiguedad
                ' factor so the captured slot shows the factor actually used. Total is then the
                ' capped daily salary × that factor × years of Antiguedad. For example, with
                ' SueldoDiario 300 and SMDF 200, 300 does not exceed 400, so with factor 12 and
                ' Antiguedad 5 the Total is 300 × 12 × 5 = 18000.
                If mTRABAJADOR.SueldoDiario > SMDF * 2 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTO.Total = SMDF * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTO.Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTO.Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If

        Catch ex As Exception
            ' Any failure, such as a missing "33" key, is only reported, and the concept keeps
            ' whatever was assigned before the exception.
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try

    End Function

    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Only Cap1 and Cap2 are consulted here, and Cap3 is ignored. When the concept is
                ' not captured, its existing Total is kept as it is and still flows into PGR2
                ' below.
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If

                Else

                End If
                ' Unlike the bonus concepts, this amount accumulates into PGR2 rather than PGR1 or
                ' PERC. Because += is used, a second call would count it twice.
                .Item("PGR2").Total += .Item("32B").Total

                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------
                mCONCEPTOS("32B").Exento = 0
                ' With Exento forced to zero, the whole Total is taxable.
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function

    Function p_35_Compensaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS

                ' When not captured, Total keeps whatever value it had before this call. No
                ' aggregate concept is increased here, unlike p_32B and p_40.
                If mCONCEPTOS("35").Capturado Then
                    If mCONCEPTOS("35").Cap1 <> 0 Then
                        mCONCEPTOS("35").Total = mCONCEPTOS("35").Cap1
                    ElseIf mCONCEPTOS("35").Cap2 <> 0 Then
                        mCONCEPTOS("35").Total = mCONCEPTOS("35").Cap2
                    ElseIf mCONCEPTOS("35").Cap3 <> 0 Then
                        mCONCEPTOS("35").Total = mCONCEPTOS("35").Cap3
                    Else
                        mCONCEPTOS("35").Total = 0
                    End If

                End If

                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------
                mCONCEPTOS("35").Exento = 0
                ' The full amount is taxable because Exento is zero.
                mCONCEPTOS("35").Gravado = mCONCEPTOS("35").Total - mCONCEPTOS("35").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_35_Compensaciones : " & ex.Message)
        End Try

    End Function

    Function p_35A_CompensacionesAnterior(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Follows the same rules as p_35, with three Cap slots and a fully taxable Total,
                ' but acts on concept "35A".
                If mCONCEPTOS("35A").Capturado Then
                    If mCONCEPTOS("35A").Cap1 <> 0 Then
                        mCONCEPTOS("35A").Total = mCONCEPTOS("35A").Cap1
                    ElseIf mCONCEPTOS("35A").Cap2 <> 0 Then
                        mCONCEPTOS("35A").Total = mCONCEPTOS("35A").Cap2
                    ElseIf mCONCEPTOS("35A").Cap3 <> 0 Then
                        mCONCEPTOS("35A").Total = mCONCEPTOS("35A").Cap3
                    Else
                        mCONCEPTOS("35A").Total = 0
                    End If

                End If

                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------
                mCONCEPTOS("35A").Exento = 0
                mCONCEPTOS("35A").Gravado = mCONCEPTOS("35A").Total - mCONCEPTOS("35A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_35A_CompensacionesAnterior : " & ex.Message)
        End Try

    End Function

    Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim AUS As Double
                Dim drSM() As DataRow
                Dim mSM As Double
                Dim qSUM As String

                ' AUS adds the day counts in DAUS and DIPE. When the bonus is not captured, a
                ' single day (AUS >= 1) cancels it entirely.
                AUS = .Item("DAUS").Total + .Item("DIPE").Total

                '************************************************************************
                'PREMIO PUNTUALIDAD PERCEPCION CONTABILIDAD
                '************************************************************************
                If .Item("40").Capturado Then

                    ' When captured but all three Cap values are zero, no branch assigns Total, so
                    ' the previous Total is kept.
                    If .Item("40").Cap1 <> 0 Then
                        .Item("40").Total = .Item("40").Cap1
                    ElseIf .Item("40").Cap2 <> 0 Then
                        .Item("40").Total = .Item("40").Cap2
                    ElseIf .Item("40").Cap3 <> 0 Then
                        .Item("40").Total = .Item("40").Cap3
                    End If

                Else

                    If AUS >= 1 Then
                        .Item("40").Total = 0
                    Else
                        mSM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' For TipoTrabajador "SA" or "SB", the fixed amount PremioPuntualidadSc
                        ' takes precedence over the percentage PremioPuntualidadSp. When both are
                        ' zero, Total is left unchanged.
                        If (mTRABAJADOR.TipoTrabajador.Trim = "SA") Or (mTRABAJADOR.TipoTrabajador.Trim = "SB") Then
                            If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadSc
                                ' The fixed amount is prorated by the days paid. For example, with
                                ' 500, a 15-day period and DVIG 13 plus DVAC 0, the result is 500
                                ' / 15 × 13 = 433.33.
                                .Item("40").Total = (.Item("40").Total / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                ' The percentage applies to the sum of concepts 01, 05 and 20, so
                                ' those must already be calculated for this worker.
                                .Item("40").Total = (.Item("01").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadSp
                            End If
                        Else
                            ' For other worker types, a ClavePuesto whose first two characters are
                            ' "01" always gets 8% of the 01+05+20 base, whatever the parameters
                            ' say. For example, a base of 6000 gives 480. Otherwise, the Cc fixed
                            ' amount is prorated as above, or failing that the Cp percentage is
                            ' applied.
                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "01" Then
                                .Item("40").Total = (.Item("01").Total + .Item("05").Total + .Item("20").Total) * 0.08
                            ElseIf gPARAMS02.PremioPuntualidadCc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadCc
                                .Item("40").Total = (.Item("40").Total / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                .Item("40").Total = (.Item("01").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                            End If
                        End If
                    End If


                End If

                ' The bonus is added to both PGR1 and PERC, which are running sums shared with the
                ' other concept routines.
                .Item("PGR1").Total += .Item("40").Total
                .Item("PERC").Total += .Item("40").Total

                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------
                .Item("40").Exento = 0
                ' Exento is zero, so Gravado equals Total.
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try

    End Function

    Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim AUS As Double
                Dim drSM() As DataRow
                Dim mSM As Double
                Dim qSUM As String


                ' Mirrors p_40 with the PremioAsistencia parameters. It reads the same DAUS+DIPE
                ' absence count, so one absence day removes both bonuses when neither is captured.
                AUS = .Item("DAUS").Total + .Item("DIPE").Total

                '************************************************************************
                'PREMIO ASISTENCIA PERCEPCION CONTABILIDAD
                '************************************************************************
                If .Item("41").Capturado Then

                    If .Item("41").Cap1 <> 0 Then
                        .Item("41").Total = .Item("41").Cap1
                    ElseIf .Item("41").Cap2 <> 0 Then
                        .Item("41").Total = .Item("41").Cap2
                    ElseIf .Item("41").Cap3 <> 0 Then
                        .Item("41").Total = .Item("41").Cap3
                    End If

                Else
                    If AUS >= 1 Then
                        .Item("41").Total = 0
                    Else
                        mSM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        If (mTRABAJADOR.TipoTrabajador.Trim = "SA") Or (mTRABAJADOR.TipoTrabajador.Trim = "SB") Then
                            If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaSc
                                ' Prorated like the punctuality bonus: fixed amount / period days
                                ' × (DVIG + DVAC).
                                .Item("41").Total = (.Item("41").Total / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                            End If
                        Else

                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "01" Then
                                ' The "01" ClavePuesto rule again overrides the parameters with a
                                ' fixed 8% of 01+05+20.
                                .Item("41").Total = (.Item("01").Total + .Item("05").Total + .Item("20").Total) * 0.08
                            ElseIf gPARAMS02.PremioAsistenciaCc <> 0 Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                                .Item("41").Total = (.Item("41").Total / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                            End If
                        End If
                    End If
                End If

                ' Accumulates into PGR1 and PERC exactly as p_40 does, so this routine also must
                ' run only once.
                .Item("PGR1").Total += .Item("41").Total
                .Item("PERC").Total += .Item("41").Total


                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------
                .Item("41").Exento = 0
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try

    End Function

    Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim sSQL As String
        Try
            With mCONCEPTOS

                Dim mSM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                Dim SM_Diario As Double = mSM

                Dim TopeMensual As Double, TopeQuincenal As Double
                ' The caps derive only from the daily minimum wage. For example, with SM 200 the
                ' monthly cap is 200 × 30 × 10 × 0.13 = 7800 and the fortnightly cap is 3900.
                TopeMensual = SM_Diario * 30 * 10 * 0.13
                TopeQuincenal = TopeMensual / 2

                '--------------------------------------------------------------------------------
                'DIAS TRABAJADOS
                '--------------------------------------------------------------------------------
                Dim DiasTrabajados As Int32 = 0
                Dim PeriodoDias As Int32

                PeriodoDias = mPERIODO.Dias
                ' DiasTrabajados is Int32, so assigning this Double sum rounds it to a whole
                ' number before the incapacity and absence days are subtracted.
                DiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total
                DiasTrabajados -= mTRABAJADOR.DiasIncapacidad
                DiasTrabajados -= mTRABAJADOR.DiasAusentismo

                Dim ImporteSoloSueldo As Double
                Dim ImporteSueldoMasFonacot As Double
                Dim ImporteSoloFonacot As Double
                Dim Socio As String

                ' A captured value replaces the whole formula, including the caps, and becomes the
                ' single amount copied to all the related concepts below.
                If .Item("42").Capturado Then
                    If .Item("42").Cap1 <> 0 Then
                        .Item("42").Total = .Item("42").Cap1
                    ElseIf .Item("42").Cap2 <> 0 Then
                        .Item("42").Total = .Item("42").Cap2
                    ElseIf .Item("42").Cap3 <> 0 Then
                        .Item("42").Total = .Item("42").Cap3
                    Else
                        .Item("42").Total = 0
                    End If
                    ImporteSoloSueldo = .Item("42").Total
                Else
                    Dim sPorcentajeFondoAhorro As Double

                    ' The first character of TipoTrabajador picks the percentage: "S" uses
                    ' FondoAhorroSp and any other character uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        sPorcentajeFondoAhorro = gPARAMS02.FondoAhorroSp
                    Else
                        sPorcentajeFondoAhorro = gPARAMS02.FondoAhorroCp
                    End If

                    ' Worked case: SueldoDiario 500 × 15 days × 0.13 = 975, which is under a 3900
                    ' cap. Only if it exceeded the cap would it become the cap per day × days
                    ' worked, that is 3900 / 15 × days.
                    ImporteSoloSueldo = mTRABAJADOR.SueldoDiario * DiasTrabajados * sPorcentajeFondoAhorro
                    If ImporteSoloSueldo > TopeQuincenal Then
                        ImporteSoloSueldo = ((TopeQuincenal / 15) * DiasTrabajados)
                    End If

                    ' A second amount is the percentage of concept 03's Total. If it exceeds the
                    ' cap, it becomes the cap per period day times concept 03 expressed in days of
                    ' salary (03 Total / SueldoDiario).
                    If .Item("03").Total >= 0 Then
                        ImporteSueldoMasFonacot = .Item("03").Total * sPorcentajeFondoAhorro
                        If ImporteSueldoMasFonacot > TopeQuincenal Then
                            ImporteSueldoMasFonacot = (((TopeQuincenal / PeriodoDias)) * (.Item("03").Total / mTRABAJADOR.SueldoDiario))
                        End If
                    End If

                    ImporteSoloSueldo += ImporteSueldoMasFonacot
                    ImporteSoloSueldo += ImporteSoloFonacot
                End If

                ' The same figure is written to 42, 54A, 54 and EX42, and EX42 is added to the
                ' running EXEN sum.
                .Item("42").Total = ImporteSoloSueldo
                .Item("54A").Total = ImporteSoloSueldo
                .Item("54").Total = ImporteSoloSueldo
                .Item("EX42").Total = ImporteSoloSueldo
                .Item("EXEN").Total += .Item("EX42").Total

                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------
                .Item("42").Exento = ImporteSoloSueldo
                ' Exento equals Total, so the fund contribution has no taxable part.
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' The With block binds concept "44" once, so every dotted member below refers to that
            ' item.
            With mCONCEPTOS("44")
                'AL APLICAR EL CALCULO LA FORMULA SE ASIGNA DE ACUERDO CON LAS REGLAS DE FF

                '*********************************************************************************************************************
                'CALCULO NORMAL O LIQUIDACION ANUAL DE FONDO DE AHORRO PTU
                '*********************************************************************************************************************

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

                    ' Outside a savings-fund period, an uncaptured Total keeps its previous value.
                    ' In such a period, it takes the accumulated balance of "54" when that balance
                    ' entry exists.
                    If mPERIODO.IsFondoAhorro Then
                        If mSALDOS("54") IsNot Nothing Then
                            .Total = mSALDOS("54").Saldo
                        End If
                    End If

                End If

                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES  - SE CAPTURAN EN '44A'
                '------------------------------------------------------------------------------------------------

                .Exento = .Total
                ' EX44 is assigned with = here but increased with += in p_44A, so p_44 must run
                ' first or the "44A" share would be overwritten.
                mCONCEPTOS("EX44").Total = .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("44A")
                'AL APLICAR EL CALCULO LA FORMULA SE ASIGNA DE ACUERDO CON LAS REGLAS DE FF

                '*********************************************************************************************************************
                'CALCULO NORMAL O LIQUIDACION ANUAL DE FONDO DE AHORRO PTU
                '*********************************************************************************************************************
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
                    If mPERIODO.IsFondoAhorro Then
                        ' Uses the accumulated balance of "54A" in the same way p_44 uses "54".
                        If mSALDOS("54A") IsNot Nothing Then
                            .Total = mSALDOS("54A").Saldo
                        End If
                    End If
                End If

                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------

                .Exento = .Total
                ' Adds onto the EX44 value set by p_44, so EX44 ends up holding both exempt
                ' amounts.
                mCONCEPTOS("EX44").Total += .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim Dias As Double
                Dim ImporteValesDespensa As Double
                Dim UMA_D As Double
                Dim VDF As Double
                Dim PorcVales As Double

                ' Days are DVIG + DVAC + DPEND + DICG, minus the worker's incapacity and absence
                ' days.
                Dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total

                '--------------------------------------
                'FAMILIA DE CONCEPTOS
                '---------------------------------------
                Dias = Dias - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo

                ' The base daily unit is UMA_Diario when Aplica_Uma is "SI" and SalarioMinimoDf
                ' otherwise.
                UMA_D = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                VDF = UMA_D * 30

                '-------------------------------------------------------------------------------------
                'VALES DE DESPENSA
                '-------------------------------------------------------------------------------------
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ' The monthly limit (unit × 30) is turned into a daily rate using the real
                    ' length of the period's starting month for "S" types, or 30 for the others,
                    ' and is then multiplied by Dias. For example, with unit 100, February at 28
                    ' days and 14 Dias, an "S" worker gets 3000 / 28 × 14 = 1500 and any other
                    ' worker gets 1400.
                    VDF = VDF / DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                Else
                    VDF /= 30
                End If

                VDF *= Dias

                If (.Item("45").Capturado) Then
                    If .Item("45").Cap1 <> 0 Then
                        ImporteValesDespensa = .Item("45").Cap1
                    ElseIf .Item("45").Cap2 <> 0 Then
                        ImporteValesDespensa = .Item("45").Cap2
                    ElseIf .Item("45").Cap3 <> 0 Then
                        ImporteValesDespensa = .Item("45").Cap3
                    Else
                        ImporteValesDespensa = 0
                    End If
                Else
                    If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1)) = "S" Then
                        PorcVales = gPARAMS02.ValesDespensaSp
                    Else
                        PorcVales = gPARAMS02.ValesDespensaCp
                    End If


                    ' The computed voucher is the percentage × daily salary × Dias, limited to VDF
                    ' when VDF is positive. For example, 0.10 × 500 × 14 = 700 stays under a VDF
                    ' of 1500.
                    ImporteValesDespensa = PorcVales * (mTRABAJADOR.SueldoDiario) * Dias
                    If VDF > 0 Then
                        If ImporteValesDespensa > VDF Then
                            ImporteValesDespensa = VDF
                        End If
                    Else
                        If VDF > ImporteValesDespensa Then
                            ImporteValesDespensa = VDF
                        End If
                    End If
                End If

                ' Rounds to a whole amount: a fractional part above 0.5 rounds up and anything
                ' else truncates, so 123.51 becomes 124 and 123.5 becomes 123.
                If (ImporteValesDespensa - Decimal.Truncate(CDec(ImporteValesDespensa))) > 0.5 Then
                    ImporteValesDespensa = Decimal.Truncate(CDec(ImporteValesDespensa)) + 1
                Else
                    ImporteValesDespensa = Decimal.Truncate(CDec(ImporteValesDespensa))
                End If

                ' Total is the rounded voucher, whether captured or computed.
                .Item("45").Total = ImporteValesDespensa

                'El Vale de despensa de Periocidad Mensual
                VDF = UMA_D * Dias

                ' The exempt limit is recomputed as unit × Dias without the monthly proration,
                ' rounded in the same way, and the exempt part is the smaller of Total and that
                ' limit. For example, with unit 100.5 and 15 days, 1507.5 rounds to 1507, so a
                ' Total of 1600 gives exempt 1507 and taxable 93.
                If (VDF - Decimal.Truncate(CDec(VDF))) > 0.5 Then
                    VDF = Decimal.Truncate(CDec(VDF)) + 1
                Else
                    VDF = Decimal.Truncate(CDec(VDF))
                End If

                ImporteValesDespensa = IIf(.Item("45").Total <= VDF, .Item("45").Total, VDF)

                ' EX49 feeds the running EXEN sum, and on the next line only the taxable remainder
                ' (45 Total − EX49) is added to PGR1.
                .Item("EX49").Total = ImporteValesDespensa
                .Item("EXEN").Total += .Item("EX49").Total

                'Opcion CXP Sueldos
                .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total

                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------
                .Item("45").Exento = ImporteValesDespensa
                ' Gravado is whatever exceeds the exempt limit, and is zero when Total is within
                ' it.
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

            End With

        Catch ex As Exception
            ' The message includes the worker's Clave so the failing record can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_46_Percepcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Only captured values set Total. When the concept is not captured, the existing
                ' Total is kept and treated as entirely taxable.
                If .Item("46").Capturado Then
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    Else
                        .Item("46").Total = 0
                    End If


                Else

                End If
                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_46_Percepcion : " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_47_Subsidio_Incapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTR = mTRABAJADOR

            With mCONCEPTOS("47")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Cap1 is taken as days multiplied by the full daily salary, with no
                        ' minimum-wage cap unlike p_33. For example, 3 days × 400 = 1200.
                        .Total = .Cap1 * mTR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                Else

                End If
                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------
                .Exento = 0
                ' The whole subsidy is taxable since Exento is zero.
                .Gravado = .Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_47_Subsidio_Incapacidad : " & ex.Message)
        End Try

    End Function

    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Unlike the other routines, the Capturado flag is not checked: any non-zero Cap
                ' value sets Total, and if all three are zero the previous Total is kept.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' The adjustment is added to the shared PGR1 sum, so it also counts once per call.
                mCONCEPTOS("PGR1").Total += .Item("50").Total
                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    Function p_PSGR_PrevisionSocialGravable(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Only the captured path sets Total. Otherwise Total keeps its prior value, and in
            ' both cases the amount is marked fully taxable.
            With mCONCEPTOS("PSGR")
                'AL APLICAR EL CALCULO LA FORMULA SE ASIGNA DE ACUERDO CON LAS REGLAS DE FF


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


                End If

                '------------------------------------------------------------------------------------------------
                'OTRAS DEDUCCIONES
                '------------------------------------------------------------------------------------------------

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_PSGR_PrevisionSocialGravable : " & ex.Message)
        End Try

    End Function

End Class
