' Computes the amounts of payroll concepts 30, 31, 40, 41, 42, 44, 44A and 44Z for one worker and
' one period by reading and writing entries of the mCONCEPTOS collection, which is keyed by
' concept code. Each method takes a captured value from Cap1, Cap2 or Cap3 when the concept is
' marked Capturado, or otherwise derives one from other concepts' totals and the global gPARAMS02
' parameters. Most methods then split the Total into Exento and Gravado, write the exempt part to
' a companion "EX.." concept and add the taxable part to the running PGR2 or PSGR totals. The
' methods depend on call order: 44 and 44A add concept 42's Total, and 44 assigns EX44 while 44A
' adds to it. 44Z sums 44, 44A and 28 and then zeroes their totals, so it must run after them.
' Each method catches its own exceptions and shows them in a MessageBox, keeping any writes made
' before the failure.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS.DATACOM
Imports LORVAVEX.NEGOCIOS.UTILERIAS
Imports System.Windows.Forms

Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' When captured, a nonzero Cap1 is taken as a count of days and multiplied by SueldoDiario,
    ''' and Cap2 is used as a plain amount only when Cap1 is 0. Without capture, Cap1 times
    ''' SueldoDiario is still used, so a zero Cap1 gives a zero total. The exempt limit is 30 days
    ''' of UMA or minimum wage, less what EX30 has already accumulated this year, floored at 0.
    ''' Example: UMA_Diario 100 gives 3000, minus 1000 accumulated leaves 2000, so a Total of 2500
    ''' splits into 2000 exempt and 500 added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                End If
            Else

                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

            End If


            Dim EXENTO As Double
            ' Exento_UMA selects which daily base multiplies the 30 days.
            EXENTO = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' The limit and the annual accumulation are compared through their string forms. When
            ' these match, the yearly exemption is used up and nothing more is exempt.
            If CStr(EXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                EXENTO = 0
            Else

                EXENTO -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' A negative remainder, which happens when the accumulation already exceeds the limit,
            ' becomes 0 so the exempt part can never be negative.
            EXENTO = IIf(EXENTO <= 0, 0, EXENTO)

            ' Above the limit, only the limit is exempt. PGR2 is incremented rather than assigned,
            ' so it keeps whatever other concepts added earlier in the same calculation.
            If mCONCEPTOS.Item("30").Total > EXENTO Then

                mCONCEPTOS.Item("EX30").Total = EXENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = EXENTO

                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            Else

                ' At or below the limit, the whole amount is exempt and PGR2 effectively receives
                ' 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, the first nonzero of Cap1, Cap2 and Cap3 becomes the Total, or 0 if all three
    ''' are zero. When not captured, Total keeps whatever value it already had. The exempt limit is
    ''' 15 days of UMA or minimum wage, with no annual accumulation subtracted.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
            End With

            With mPERIODO
            End With

            With mCONCEPTOS


                If mCONCEPTOS("31").Capturado Then
                    If mCONCEPTOS("31").Cap1 <> 0 Then
                        mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap1
                    Else
                        If mCONCEPTOS("31").Cap2 <> 0 Then
                            mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap2
                        Else
                            If mCONCEPTOS("31").Cap3 <> 0 Then
                                mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap3
                            Else
                                mCONCEPTOS("31").Total = 0
                            End If

                        End If

                    End If
                Else

                End If

            End With
            Dim EXENTO As Double
            ' Example: UMA_Diario 100 gives a limit of 1500, so a Total of 2000 becomes 1500
            ' exempt, 500 taxable, and 500 added to PGR2.
            EXENTO = IIf(mCONCEPTOS("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If mCONCEPTOS.Item("31").Total > EXENTO Then

                mCONCEPTOS.Item("EX31").Total = EXENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total
                mCONCEPTOS.Item("31").Exento = EXENTO

                mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento

            Else


                mCONCEPTOS.Item("EX31").Total = mCONCEPTOS.Item("31").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total
                mCONCEPTOS.Item("31").Exento = mCONCEPTOS.Item("31").Total
                mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' A captured Cap1 is used as is. Otherwise the premium comes from the sum of concept 01 and 02
    ''' totals times a per-unit rate, or from a monthly amount prorated by qualifying days. It is
    ''' capped at the daily base times the DNOM days, and is always fully taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim MES As Integer
            Dim SD_CICLO, SD_DIARIO, SD_IMPORTE, DIAS, DIAS_C, DIAS_MAX, CONFIDENCIALES As Double
            With mTRABAJADOR

            End With

            With mPERIODO

                SD_CICLO = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                SD_DIARIO = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' MES holds the number of days in the month of the period start, for example 31
                ' for a January start, and serves as the divisor for prorating the monthly amount.
                MES = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                DIAS = mCONCEPTOS("DNOM").Total
                ' Cap for the calculated premium. Example: a daily base of 100 and a DNOM total of
                ' 15 give 1500.
                SD_IMPORTE = SD_CICLO * DIAS

                With mCONCEPTOS.Item("40")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        ' Trab_p_punt is a comma-delimited list of worker keys. Wrapping the key
                        ' in commas keeps "12" from matching "123". Listed workers leave the
                        ' function with Total, Exento and Gravado untouched.
                        If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then

                            Exit Function
                        Else

                            ' Days counted for proration are DVIG plus SEPD plus DPEND, and DAUS
                            ' absence days are subtracted only when PagoVigencia is "NO".
                            If gPARAMS02.PagoVigencia = "NO" Then
                                CONFIDENCIALES = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                            Else
                                CONFIDENCIALES = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            End If


                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                                DIAS_MAX = 15
                            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                DIAS_MAX = 7
                            End If

                            DIAS_C = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                            ' A category factor of "C" uses the Cp/Cc parameter pair, and any
                            ' other value uses Sp/Sc. Exactly one parameter of the pair must be
                            ' positive. If both are zero or both are positive, Total keeps its
                            ' previous value. Example of the monthly form: Cc 3000, MES 30 and 15
                            ' days give 1500.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                                If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                                    .Total = DIAS_C * gPARAMS02.PremioPuntualidadCp
                                ElseIf gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                                    .Total = gPARAMS02.PremioPuntualidadCc / MES * CONFIDENCIALES

                                End If
                            Else

                                If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                                    .Total = DIAS_C * gPARAMS02.PremioPuntualidadSp
                                ElseIf gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                                    .Total = gPARAMS02.PremioPuntualidadSc / MES * CONFIDENCIALES

                                End If
                            End If

                            ' The cap applies only on the calculated path. A captured Cap1 is
                            ' never limited.
                            If .Total >= SD_IMPORTE Then
                                .Total = SD_IMPORTE

                            End If

                        End If

                    End If

                    ' Reached by both the captured and the calculated paths, so the whole premium
                    ' always counts as taxable.
                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same steps as p_40_PremioPuntualidad, but reads concept 41, the Trab_p_asis
    ''' exclusion list and the PremioAsistencia parameters.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim MES As Integer
            Dim SD_CICLO, SD_DIARIO, SD_IMPORTE, DIAS, DIAS_C, DIAS_MAX, CONFIDENCIALES As Double
            With mTRABAJADOR

            End With

            With mPERIODO

                SD_CICLO = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                SD_DIARIO = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                MES = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                DIAS = mCONCEPTOS("DNOM").Total
                SD_IMPORTE = SD_CICLO * DIAS

                With mCONCEPTOS.Item("41")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        ' Workers found in the comma-delimited Trab_p_asis list exit here, with
                        ' concept 41 left as it was.
                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then

                            Exit Function
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then
                                CONFIDENCIALES = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                            Else
                                CONFIDENCIALES = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            End If


                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                                DIAS_MAX = 15
                            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                DIAS_MAX = 7
                            End If

                            DIAS_C = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                            ' Category "C" selects PremioAsistenciaCp/Cc, and all others select
                            ' Sp/Sc. If neither or both of a pair are positive, no new Total is
                            ' written.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                                If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                                    .Total = DIAS_C * gPARAMS02.PremioAsistenciaCp
                                ElseIf gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaCc / MES * CONFIDENCIALES

                                End If
                            Else

                                If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                                    .Total = DIAS_C * gPARAMS02.PremioAsistenciaSp
                                ElseIf gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaSc / MES * CONFIDENCIALES

                                End If
                            End If

                            ' Caps the calculated premium at the daily base times DNOM days.
                            If .Total >= SD_IMPORTE Then
                                .Total = SD_IMPORTE

                            End If

                        End If

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes the savings-fund amount for concept 42, either captured or derived from salary
    ''' totals or a prorated monthly amount. The derived amount is capped at IMSS_IDEAL, and the
    ''' exempt part is the smaller of the amount and AUX_EXENTO. EX42 receives the exempt part and
    ''' PSGR accumulates the taxable remainder.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal MOD_CALCULO As String)
        Dim IMSS_IDEAL As Double

        Dim DIAS_VAC_APAGAR As Double
        Dim DIAS_VIGENTES, DIAS_AUSENCIA, SUELDO_DIARIO As Double
        Dim OCTAVAPARTE, MES As Integer
        Dim AUX_EXENTO, SD_CICLO As Double
        Try
            With mPERIODO

                MES = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))


                With mTRABAJADOR
                End With

                With mCONCEPTOS
                End With

                With mANUALES

                End With


                ' Vacation-related days (DVAC, DVAA, SEPVA) count toward both the IMSS_IDEAL days
                ' and the days in force.
                DIAS_VAC_APAGAR = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DVAA").Total _
                                                   + mCONCEPTOS("SEPVA").Total

                ' In calculation mode "F" vacation days are not counted.
                If MOD_CALCULO = "F" Then
                    DIAS_VAC_APAGAR = 0
                End If

                SD_CICLO = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                ' Per-day ceiling: daily base × 30.4 × 10 × 0.13, divided by 30, then times the
                ' paid days. Example: a base of 100 gives 3952 per month, about 131.73 per day,
                ' and about 1976 for 15 days.
                IMSS_IDEAL = SD_CICLO * 30.4 * 10 * 0.13

                IMSS_IDEAL /= 30
                IMSS_IDEAL *= mCONCEPTOS("DNOM").Total + DIAS_VAC_APAGAR + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total


                AUX_EXENTO = IIf(mCONCEPTOS("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                ' Monthly exempt limit: daily base × 30 × 10 × 0.13. It is reduced by what EX42
                ' has already accumulated this month and floored at 0. Example: a base of 100 with
                ' nothing accumulated gives 3900.
                AUX_EXENTO = AUX_EXENTO * 30 * 10 * 0.13


                AUX_EXENTO -= mANUALES.Item("EX42").AcumuladoMensual

                AUX_EXENTO = IIf(AUX_EXENTO <= 0, 0, AUX_EXENTO)

                OCTAVAPARTE = mPERIODO.Dias

                Dim FONDOAHORRO, DIAS_PAGADOS As Double
                If mCONCEPTOS("42").Capturado Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    FONDOAHORRO = mCONCEPTOS("42").Total

                    ' In mode "F" a concept whose IsFiniquito is 0 has all three captured values
                    ' and Total cleared and Capturado reset, so no captured amount carries into
                    ' this calculation.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                        FONDOAHORRO = 0
                        mCONCEPTOS("42").Cap1 = FONDOAHORRO
                        mCONCEPTOS("42").Cap2 = FONDOAHORRO
                        mCONCEPTOS("42").Cap3 = FONDOAHORRO
                        mCONCEPTOS("42").Total = FONDOAHORRO
                        mCONCEPTOS("42").Capturado = False
                    End If

                    ' Exempt part = min(captured amount, remaining monthly exemption). On this
                    ' path the IMSS_IDEAL cap is not applied.
                    If FONDOAHORRO > AUX_EXENTO Then
                        mCONCEPTOS("42").Exento = AUX_EXENTO

                    Else
                        mCONCEPTOS("42").Exento = FONDOAHORRO

                    End If

                Else
                    ' Department and position exclusion lists are comma-delimited, like the
                    ' premium lists. Excluded workers exit with 42, EX42 and PSGR left unchanged.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                        Exit Function
                    Else
                        If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            Exit Function
                        Else

                            DIAS_VIGENTES = mCONCEPTOS("DVIG").Total + DIAS_VAC_APAGAR + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            DIAS_PAGADOS = DIAS_VAC_APAGAR + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            DIAS_AUSENCIA = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total

                            ' Days in force = DVIG + paid days (vacation, DIASC, DPEND, SEPD) −
                            ' (DAUS − DIASO), floored at 0. Example: DVIG 15, no paid extras, DAUS
                            ' 2, DIASO 1 give 14.
                            DIAS_VIGENTES = mCONCEPTOS("DVIG").Total + DIAS_PAGADOS - DIAS_AUSENCIA
                            If DIAS_VIGENTES <= 0 Then DIAS_VIGENTES = 0

                            ' The base for the per-unit rate is the sum of concept 01 and 02
                            ' totals.
                            SUELDO_DIARIO = (mCONCEPTOS("01").Total + mCONCEPTOS("02").Total)

                            ' The first letter "S" of TipoTrabajador selects FondoAhorroSp/Sc, and
                            ' anything else selects Cp/Cc. If neither or both of a pair are
                            ' positive, FONDOAHORRO stays at its initial 0. Example: Sc 3000, MES
                            ' 30 and 14 days give 1400.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then

                                If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                                    FONDOAHORRO = SUELDO_DIARIO * gPARAMS02.FondoAhorroSp

                                ElseIf gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                                    FONDOAHORRO = gPARAMS02.FondoAhorroSc / MES * DIAS_VIGENTES

                                End If

                            Else

                                If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                                    FONDOAHORRO = SUELDO_DIARIO * gPARAMS02.FondoAhorroCp

                                ElseIf gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                                    FONDOAHORRO = gPARAMS02.FondoAhorroCc / MES * DIAS_VIGENTES

                                End If


                            End If

                            ' Cap1 records the days in force. Total written here is replaced by
                            ' the final assignment after the ceiling.
                            mCONCEPTOS("42").Cap1 = DIAS_VIGENTES
                            mCONCEPTOS("42").Total = FONDOAHORRO

                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                                FONDOAHORRO = 0
                                mCONCEPTOS("42").Cap1 = FONDOAHORRO
                                mCONCEPTOS("42").Cap2 = FONDOAHORRO
                                mCONCEPTOS("42").Cap3 = FONDOAHORRO
                                mCONCEPTOS("42").Total = FONDOAHORRO
                                mCONCEPTOS("42").Capturado = False
                            End If

                            ' The ceiling is applied after the mode "F" reset, so a cleared amount
                            ' stays 0.
                            If FONDOAHORRO > IMSS_IDEAL Then
                                FONDOAHORRO = IMSS_IDEAL
                            End If


                            If FONDOAHORRO > AUX_EXENTO Then
                                mCONCEPTOS("42").Exento = AUX_EXENTO
                            Else
                                mCONCEPTOS("42").Exento = FONDOAHORRO
                            End If

                        End If ' PUESTO*FONDO AHORRO 
                    End If 'DEPARTAMENTO*FONDO AHORRO
                End If 'CAPTURA


                ' Writing FONDOAHORRO again makes the capped amount the stored Total. Example:
                ' 1976 with 3900 exempt available gives EX42 1976, and PSGR gains 0.
                mCONCEPTOS("42").Total = FONDOAHORRO

                mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
                mCONCEPTOS("PSGR").Total += mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1..Cap3 and is wholly exempt. Otherwise it
    ''' is the balance of saldo "54" plus the current concept 42 Total. If no "54" balance exists,
    ''' the 42 amount is added to whatever Total and Exento already held.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
            End With

            With mTRABAJADOR
            End With

            With mCONCEPTOS


                With .Item("44")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else

                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else

                                If .Cap3 <> 0 Then
                                    .Total = .Cap3

                                Else

                                    .Total = 0

                                End If
                            End If

                        End If
                        .Exento = .Total

                        ' EX44 is assigned rather than added to here, while p_44A adds to it
                        ' afterward, so this method must run first.
                        mCONCEPTOS("EX44").Total = .Exento
                    Else

                        'Se calcula sobre saldo
                        If Not mSALDOS.Item("54") Is Nothing Then

                            .Total = mSALDOS.Item("54").Saldo
                            .Exento = mSALDOS.Item("54").Saldo
                        End If

                        ' Concept 42 must already be calculated for this period, because its Total
                        ' is read here.
                        .Total += mCONCEPTOS("42").Total
                        .Exento += mCONCEPTOS("42").Total
                        mCONCEPTOS("EX44").Total = .Exento

                    End If


                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Mirrors p_44 using concept 44A and saldo "54A", again adding concept 42's Total. EX44 is
    ''' incremented, so it ends up holding the exempt parts of both 44 and 44A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
            End With

            With mTRABAJADOR
            End With

            With mCONCEPTOS


                With .Item("44A")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else

                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else

                                If .Cap3 <> 0 Then
                                    .Total = .Cap3

                                Else

                                    .Total = 0

                                End If
                            End If

                        End If
                        .Exento = .Total

                        mCONCEPTOS("EX44").Total += .Exento
                    Else

                        'Se calcula sobre saldo
                        If Not mSALDOS.Item("54A") Is Nothing Then

                            .Total = mSALDOS.Item("54A").Saldo
                            .Exento = mSALDOS.Item("54A").Saldo
                        End If

                        .Total += mCONCEPTOS("42").Total
                        .Exento += mCONCEPTOS("42").Total
                        mCONCEPTOS("EX44").Total += .Exento

                    End If


                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, 44Z takes the first nonzero of Cap1..Cap3, and if all are zero its Total is
    ''' left unchanged. Otherwise it sums the totals of 44, 44A and 28.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("44Z").Capturado Then

                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1

                    Else

                        If .Item("44Z").Cap2 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap2

                        Else

                            If .Item("44Z").Cap3 <> 0 Then
                                .Item("44Z").Total = .Item("44Z").Cap3

                            End If
                        End If
                    End If


                Else

                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total

                End If

                ' The source totals are zeroed so each amount is reported only once, under 44Z.
                ' Their Exento values and EX44 are not changed here, and 44Z itself carries no
                ' exempt or taxable split.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function


End Class
