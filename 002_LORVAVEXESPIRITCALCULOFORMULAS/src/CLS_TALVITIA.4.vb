' Calculates several payroll concepts for one worker and one period: the concept 31 payment, the
' bonuses of concepts 40 and 41, the concept 42 fund amount, its two refunds (44 and 44A), their
' combined settlement (44Z) and the concept 45 vouchers. Each method reads day counts and wage
' totals from the concept collection by code string, reads limits and rates from gPARAMS02, and
' writes Total, Exento and Gravado back into the same entries. No return value is ever assigned,
' so callers must read the results from the collection. Order matters: 42 must run before 44 and
' 44A, 44 before 44A, and 44Z after 44, 44A and 28. Any exception is shown in a message box, and
' values already written stay in place.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports MinetraCore
Imports MinetraLogic
Imports Espirit.Formulas
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.Formulas.Tablas
Imports LORVAVEX.ESPIRIT.Formulas.I_FORMULARIO
Imports LORVAVEX.ESPIRIT.SALAR.MODULO_DE_SUELDOS.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_UTILS

Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fixes concept 31's Total, then splits it into an exempt part capped at 15 daily amounts and
    ''' a taxable remainder.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
        As Object 'Implements I_FORMULARIO.p_31_PTU_PAGO_
        Try
            Dim ClsTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim ClsPeriodo As CLS_PERIODO = mPERIODO
            Dim ClsConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured entry takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if all three
            ' are zero. An entry that is not captured keeps whatever Total it already had.
            If mCONCEPTOS("31").Capturado Then
                If mCONCEPTOS("31").Cap1 <> 0 Then
                    mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap1
                ElseIf mCONCEPTOS("31").Cap2 <> 0 Then
                    mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap2
                ElseIf mCONCEPTOS("31").Cap3 <> 0 Then
                    mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap3
                Else
                    mCONCEPTOS("31").Total = 0
                End If
            End If


            Dim EXcento As Double = 0
            Dim Gravado As Double = 0

            ' The Exento_UMA flag picks the daily base. With UMA_Diario 100 and the flag set, the
            ' exempt ceiling is 100 × 15 = 1500.
            EXcento = CDbl(IIf(mCONCEPTOS("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

            '-----calculo de la ptu para que no salga gravado--------
            If mCONCEPTOS("31").Total > EXcento Then
                mCONCEPTOS("EX31").Total = EXcento
                ' PGR2 is added to rather than assigned, so it gathers taxable amounts from other
                ' concepts as well.
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total)
                mCONCEPTOS("31").Exento = EXcento
                mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento
            Else

                mCONCEPTOS("EX31").Total = mCONCEPTOS("31").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total)
                mCONCEPTOS("31").Exento = mCONCEPTOS("31").Total
                mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the concept 40 bonus either as a percentage of the 01 + 02 totals or as a fixed
    ''' monthly amount prorated by days. Outside captured mode, it then caps the result at the daily
    ''' base times the DNOM days. The result is always fully taxable.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
    As Object 'Implements I_FORMULARIO.p_40_PremioPuntualidad
        Try
            Dim ClsTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim ClsPeriodo As CLS_PERIODO = mPERIODO
            Dim max_fonacot, maxfonacot_t As Double
            Dim salmin, sal_min_cdf, sdi, nominales, fondo, pte_bim As Double

            ' AplicaUma "SI" selects UMA_Diario, otherwise the minimum wage. With a base of 200
            ' and DNOM 15, the cap pr_puntualidad is 3000.
            max_fonacot = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            maxfonacot_t = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dias_mes As Integer = Date.DaysInMonth(Year(ClsPeriodo.FechaInicial), Month(ClsPeriodo.FechaInicial))
            Dim nomi As Double = 0
            Dim factor_dias As Double = 0
            Dim pr_puntualidad As Double = 0

            nomi = mCONCEPTOS("DNOM").Total
            pr_puntualidad = max_fonacot * nomi

            '-------ptte puntualidad 
            With mCONCEPTOS("40")

                ' Captured mode uses Cap1 only, unlike concept 31. The cap further down does not
                ' apply on this path.
                If .Capturado Then
                    .Total = .Cap1


                Else

                    Dim baseGrav As Double = 0
                    ' Trab_p_asis and Trab_p_punt hold keys wrapped in commas. A key matches only
                    ' when the list itself has leading and trailing commas, e.g. ",123,456,". On a
                    ' match the function leaves at once, so Total, Exento and Gravado keep their
                    ' previous values.
                    If InStr(gPARAMS02.Trab_p_punt, "," & ClsTrabajador.Clave.Trim & ",") Then Exit Function

                    ' When PagoVigencia is "NO", DAUS absence days reduce the prorating days.
                    ' Otherwise absences are ignored.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        baseGrav = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                    Else
                        baseGrav = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    End If
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        factor_dias = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        factor_dias = 7
                    End If

                    fondo = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        ' Exactly one of the two parameters must be positive. With a percentage of
                        ' 0.1 and a fondo of 10000, Total is 1000. If both or neither are set, no
                        ' branch runs and Total keeps its prior value.
                        If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then

                            .Total = fondo * gPARAMS02.PremioPuntualidadCp

                        ElseIf gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then

                            ' A fixed monthly amount is prorated over the calendar days of the
                            ' month in which the period starts. For example, 3100 / 31 × 15 days =
                            ' 1500.
                            .Total = gPARAMS02.PremioPuntualidadCc / Dias_mes * baseGrav

                        End If

                    Else

                        If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then

                            .Total = fondo * gPARAMS02.PremioPuntualidadSp

                        ElseIf gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then

                            .Total = gPARAMS02.PremioPuntualidadSc / Dias_mes * baseGrav

                        End If

                    End If

                    ' The cap works as a minimum: with the cap at 3000 and a computed 3500, Total
                    ' becomes 3000.
                    If .Total >= pr_puntualidad Then

                        .Total = pr_puntualidad

                    End If


                End If

                ' Exento is forced to 0 on both paths, so Gravado always equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same steps as p_41's twin for concept 40, but uses the PremioAsistencia
    ''' parameters and the Trab_p_asis exclusion list, and writes into concept 41.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
    As Object 'Implements I_FORMULARIO.p_41_PremioAsistencia
        Try
            Dim ClsTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim ClsPeriodo As CLS_PERIODO = mPERIODO
            Dim salmin, sal_min_cdf, sdi, nominales, fondo, pte_bim As Double
            Dim max_fonacot, maxfonacot_t As Double

            max_fonacot = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            maxfonacot_t = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dias_mes As Integer = Date.DaysInMonth(Year(ClsPeriodo.FechaInicial), Month(ClsPeriodo.FechaInicial))
            Dim nomi As Double = 0
            Dim factor_dias As Double = 0
            Dim pr_puntualidad As Double = 0

            nomi = mCONCEPTOS("DNOM").Total


            pr_puntualidad = max_fonacot * nomi

            '-------ptte puntualidad 

            With mCONCEPTOS("41")

                If .Capturado Then
                    .Total = .Cap1


                Else

                    ' A listed worker key ends the function before any value of concept 41 is
                    ' written.
                    If InStr(gPARAMS02.Trab_p_asis, "," & ClsTrabajador.Clave.Trim & ",") Then Exit Function

                    Dim baseGrav As Double = 0
                    If gPARAMS02.PagoVigencia = "NO" Then
                        baseGrav = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                    Else
                        baseGrav = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    End If
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        factor_dias = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        factor_dias = 7
                    End If

                    fondo = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then

                            .Total = fondo * gPARAMS02.PremioAsistenciaCp

                        ElseIf gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then

                            .Total = gPARAMS02.PremioAsistenciaCc / Dias_mes * baseGrav

                        End If

                    Else

                        If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then

                            .Total = fondo * gPARAMS02.PremioAsistenciaSp

                        ElseIf gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then

                            .Total = gPARAMS02.PremioAsistenciaSc / Dias_mes * baseGrav

                        End If

                    End If

                    ' The cap is again the daily base times DNOM, as for concept 40.
                    If .Total >= pr_puntualidad Then

                        .Total = pr_puntualidad

                    End If


                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the concept 42 fund amount and its exempt part. In the "F" mode, the amount is
    ''' zeroed for entries whose IsFiniquito is 0. The taxable excess is written to PSGR.Gravado.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) _
        As Object 'Implements I_FORMULARIO.p_42_FondoAhorro
        Dim Im_fondo42 As Double
        Try
            Dim Bimestre As Integer
            Dim mesinicial As Integer
            Dim diasmes As Double
            Dim diasC As Double
            Dim Diurna_per_diario As Double
            Dim ClsPeriodo As CLS_PERIODO = mPERIODO
            Dim ClsTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim ClsConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim clsAntiguos As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim percepcion_diario As Double
            Dim monto42 As Double
            Dim SDI As Double
            Dim suc As Double
            Dim sucd As Double
            Dim DIAS_Mes As Integer
            Dim Salonhorasgr As Double
            Dim percepcion As Double
            Dim diasact As Double = 0
            Dim ain As Double
            Dim dias_ause_zendania As Double = 0

            percepcion_diario = CDbl(IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            SDI = CDbl(IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))


            ' Vacation-related day counts. They are dropped in the "F" mode, so they count neither
            ' toward the cap days nor the worked days.
            percepcion = ClsConceptos("DVAC").Total + ClsConceptos("DVAA").Total +
                          ClsConceptos("SEPVA").Total

            DIAS_Mes = Date.DaysInMonth(Year(ClsPeriodo.FechaInicial), Month(ClsPeriodo.FechaInicial))

            If MOD_CALCULO = "F" Then
                percepcion = 0

            End If

            ' Cap for the period. With a daily base of 100, it is 100 × 30.4 × 10 × 0.13 = 3952 a
            ' month. Divided by 30 and multiplied by 15 days, that gives 1976.
            Salonhorasgr = percepcion_diario * 30.4 * 10 * 0.13
            Salonhorasgr = (Salonhorasgr) / 30 * (ClsConceptos("DNOM").Total + percepcion + ClsConceptos("SEPD").Total + ClsConceptos("DPEND").Total + ClsConceptos("DIASO").Total)

            ' Exempt room for the period. With SDI 100, it is 3900. Minus 1000 already accumulated
            ' in EX42, it leaves 2900. It is floored at 0 so the exempt part is never negative.
            ain = SDI * 30 * 10 * 0.13

            ain = ain - clsAntiguos("EX42").AcumuladoMensual
            ain = IIf(ain <= 0, 0, ain)
            'FONDO DE AHORRO
            mesinicial = ClsPeriodo.Dias
            ' A captured amount is used as entered. It is limited only by the exempt room, not by
            ' Salonhorasgr.
            If mCONCEPTOS("42").Capturado Then
                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                Im_fondo42 = mCONCEPTOS("42").Total
                ' In the "F" mode, an entry not flagged IsFiniquito is cleared and un-captured, so
                ' a later run recalculates it.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                    Im_fondo42 = 0
                    mCONCEPTOS("42").Cap1 = Im_fondo42
                    mCONCEPTOS("42").Cap2 = Im_fondo42
                    mCONCEPTOS("42").Cap3 = Im_fondo42
                    mCONCEPTOS("42").Total = Im_fondo42
                    mCONCEPTOS("42").Capturado = False
                End If
                ' Exento is the smaller of the amount and ain. For example, 3000 against 2900
                ' gives an Exento of 2900.
                If Im_fondo42 > ain Then
                    Dim excento As Double = ain

                    ClsConceptos("42").Exento = excento

                Else
                    Dim excento As Double = Im_fondo42

                    ClsConceptos("42").Exento = excento
                End If
            Else
                ' Department and position exclusion lists use the same comma-wrapped match as the
                ' bonuses. A match leaves every concept 42 value untouched.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & ClsTrabajador.ClaveDepartamento.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & ClsTrabajador.ClavePuesto.Trim & ",") Then Exit Function
                sucd = ClsConceptos("DVIG").Total + percepcion + ClsConceptos("SEPD").Total + ClsConceptos("DPEND").Total

                '---------dias laborados------------------------
                diasact = percepcion + ClsConceptos("DIASC").Total + ClsConceptos("DPEND").Total + ClsConceptos("SEPD").Total
                dias_ause_zendania = ClsConceptos("DAUS").Total - ClsConceptos("DIASO").Total

                ' Worked days are DVIG + diasact − (DAUS − DIASO), floored at 0. For example, 15 +
                ' 2 − (3 − 1) = 15.
                sucd = ClsConceptos("DVIG").Total + diasact - dias_ause_zendania
                If sucd <= 0 Then sucd = 0

                Dim sdiFondo As Double = ClsConceptos("01").Total + ClsConceptos("02").Total
                ' The first letter of TipoTrabajador chooses between the S and C parameter sets.
                ' The bonus methods instead test CategoriaFactor against "C".
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                        Im_fondo42 = sdiFondo * gPARAMS02.FondoAhorroSp
                    ElseIf gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                        Im_fondo42 = gPARAMS02.FondoAhorroSc / DIAS_Mes * sucd
                    End If
                Else
                    If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                        Im_fondo42 = sdiFondo * gPARAMS02.FondoAhorroCp
                    ElseIf gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                        Im_fondo42 = gPARAMS02.FondoAhorroCc / DIAS_Mes * sucd
                    End If
                End If
                ' Cap1 keeps the day count used, not an amount.
                ClsConceptos("42").Cap1 = sucd
                ClsConceptos("42").Total = Im_fondo42
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                    Im_fondo42 = 0
                    mCONCEPTOS("42").Cap1 = Im_fondo42
                    mCONCEPTOS("42").Cap2 = Im_fondo42
                    mCONCEPTOS("42").Cap3 = Im_fondo42
                    mCONCEPTOS("42").Total = Im_fondo42
                    mCONCEPTOS("42").Capturado = False
                End If
                ' The cap applies only after the "F"-mode zeroing. A zeroed amount stays 0.
                If Im_fondo42 > Salonhorasgr Then
                    Im_fondo42 = Salonhorasgr

                End If
                If Im_fondo42 > ain Then
                    Dim excento As Double = ain
                    ClsConceptos("42").Exento = excento
                Else
                    Dim excento As Double = Im_fondo42
                    ClsConceptos("42").Exento = excento
                End If
            End If
            ' Overwrites the uncapped Total written earlier with the final capped amount.
            ClsConceptos("42").Total = Im_fondo42
            ' PSGR.Gravado is assigned, replacing any earlier value. Concept 45 adds to PSGR.Total
            ' instead.
            ClsConceptos("PSGR").Gravado = ClsConceptos("42").Total - ClsConceptos("42").Exento

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the concept 44 refund. It takes the captured value, or the saldo "54" plus the current
    ''' concept 42 amount, all exempt. It then assigns that exempt amount to EX44.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
As Object 'Implements I_FORMULARIO.p_44_DevolucionFondoAhorroTrabajador
        Try
            Dim ClsTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim ClsPeriodo As CLS_PERIODO = mPERIODO

            With mCONCEPTOS("44")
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
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Without a "54" saldo, Total and Exento start from their existing values. For
                    ' example, a saldo of 5000 plus a concept 42 of 500 gives 5500.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = CDbl(mSALDOS("54").Saldo)
                        .Exento = CDbl(mSALDOS("54").Saldo)
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    ' EX44 is assigned here and added to by p_44A, so this method must run first.
                    mCONCEPTOS("EX44").Total = .Exento
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Mirrors p_44 for concept 44A using saldo "54A", and also adds the current concept 42 amount.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
As Object 'Implements I_FORMULARIO.p_44A_DevolucionFondoAhorroEmpresa
        Try
            Dim ClsTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim ClsPeriodo As CLS_PERIODO = mPERIODO
            With mCONCEPTOS("44A")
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
                    .Exento = .Total
                    ' Adds to EX44, so EX44 ends up as the sum of both exempt refunds.
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = CDbl(mSALDOS("54A").Saldo)
                        .Exento = CDbl(mSALDOS("54A").Saldo)
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Merges concepts 44, 44A and 28 into 44Z, then zeroes the three sources so the combined
    ''' amount appears only under 44Z.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
As Object 'Implements I_FORMULARIO.p_44Z_LIQFAEMPTRAB_
        Try
            With mCONCEPTOS
                ' With all three captures at zero, Total keeps its prior value, because there is
                ' no final else branch.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' Only the Totals are cleared. The Exento of 44 and 44A, and EX44, stay as they
                ' were set.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' 44Z carries neither an exempt nor a taxable part.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 45 either as a percentage of the 01 + 02 totals or as a fixed monthly
    ''' amount prorated by days. It caps a calculated amount by a day-based ceiling. It stores the
    ''' exempt part in 49 and in 45's Exento, and adds the taxable rest to PSGR.Total.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
        As Object 'Implements I_FORMULARIO.p_45_ValesDespensa
        Dim ClsTrabajador As CLS_TRABAJADORc

        Try
            Dim ClsPeriodo As CLS_PERIODO = mPERIODO
            ClsTrabajador = mTRABAJADOR
            Dim ClsConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim clsAntiguos As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim suc, sucd As Double
            Dim percepcion_diario, monto45 As Double
            Dim monto52, monto53 As Double
            Dim num_dias, calc_dias_standar, calc_dias_mes As Double
            Dim r45 As Double
            Dim SDI As Double
            Dim monto49 As Double
            Dim exe49 As Double
            Dim monto_prima_a As Double
            Dim fov As Double
            Dim ain As Double
            Dim Dias_mes As Integer
            Dim Salonhorasgr As Double
            Dim percepcion As Double
            Dim fondo As Double
            Dim percepcion_mensual As Double
            Dim dias_pagar As Double
            Dim diasact, diasmes As Double
            Dim no_laborados As Double = 0
            Dim dias_ause_zendania As Double = 0
            ' Paid days are worked, vacation and pending days minus net absences (DAUS − DIASO).
            dias_pagar = ClsConceptos("DVIG").Total + ClsConceptos("DVAC").Total + ClsConceptos("SEPD").Total + ClsConceptos("DPEND").Total +
                            ClsConceptos("DVAA").Total + ClsConceptos("SEPVA").Total
            dias_pagar = dias_pagar - (ClsConceptos("DAUS").Total - ClsConceptos("DIASO").Total)

            ' A worker hired inside the period is paid from the hire date through the period end,
            ' inclusive. For example, hired on the 10th with the period ending on the 15th gives 6
            ' days.
            If ClsTrabajador.FechaIngreso >= ClsPeriodo.FechaInicial And ClsTrabajador.FechaIngreso <= ClsPeriodo.FechaFinal Then
                dias_pagar = DateDiff(DateInterval.Day, ClsTrabajador.FechaIngreso, ClsPeriodo.FechaFinal) + 1
            End If

            Dias_mes = Date.DaysInMonth(Year(ClsPeriodo.FechaInicial), Month(ClsPeriodo.FechaInicial))
            percepcion_diario = CDbl(IIf(ClsConceptos("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            SDI = CDbl(IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            ' Monthly exempt room is 30 daily amounts minus what EX49 already accumulated, floored
            ' at 0.
            monto49 = SDI * 30

            monto49 -= clsAntiguos("EX49").AcumuladoMensual
            monto49 = IIf(monto49 <= 0, 0, monto49)

            ' Ceiling for calculated amounts. With a daily base of 100, a 30-day month and 15
            ' days, it is 3040 / 30 × 15 = 1520.
            monto45 = (percepcion_diario * 30.4)
            monto45 = (monto45) / Dias_mes * (ClsConceptos("DNOM").Total + ClsConceptos("DVAC").Total + ClsConceptos("SEPD").Total + ClsConceptos("DPEND").Total + ClsConceptos("DIASO").Total + ClsConceptos("DVAA").Total + ClsConceptos("SEPVA").Total)


            r45 = 0

            sucd = ClsConceptos("01").Total + ClsConceptos("02").Total
            ' A captured Cap1 skips the monto45 ceiling but is still split against the exempt
            ' room.
            If ClsConceptos("45").Capturado Then
                r45 = ClsConceptos("45").Cap1
                If r45 > monto49 Then
                    ain = monto49

                Else
                    ain = r45
                End If
            Else
                ' If both or neither rate parameters are set, r45 stays 0 and nothing is written
                ' below.
                If ClsTrabajador.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then

                        r45 = sucd * gPARAMS02.ValesDespensaCp

                    ElseIf gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                        r45 = gPARAMS02.ValesDespensaCc / Dias_mes * dias_pagar
                    End If

                Else

                    If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then

                        r45 = sucd * gPARAMS02.ValesDespensaSp

                    ElseIf gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then

                        r45 = gPARAMS02.ValesDespensaSc / Dias_mes * dias_pagar

                    End If
                End If


                ' The calculated amount is limited to monto45 before the exempt split.
                If r45 > monto45 Then
                    r45 = monto45
                End If

                If r45 > monto49 Then
                    ain = monto49

                Else
                    ain = r45
                End If
            End If

            ' Results are written only for a positive amount. Otherwise 45, 49 and PSGR keep their
            ' previous values.
            If r45 > 0 Then
                ClsConceptos("45").Total = r45
                ClsConceptos("49").Total = ain
                ClsConceptos("45").Exento = ain
                ' PSGR.Total accumulates the taxable excess. For example, r45 1500 with ain 1200
                ' adds 300.
                ClsConceptos("PSGR").Total += ClsConceptos("45").Total - ClsConceptos("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & ClsTrabajador.Clave.Trim & "): " + ex.Message)
        End Try
    End Function

End Class
