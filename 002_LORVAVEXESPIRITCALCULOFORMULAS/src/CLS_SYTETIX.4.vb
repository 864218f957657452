' Calculates the pay concepts of one worker for one period, each method reading and writing
' entries of a concept collection looked up by code (such as "40A", "42", "DVIG") through their
' Total, Exento, Gravado and captured values. The methods take the day counters (DVIG, DAUS and
' the rest) and earlier concept totals, plus global settings in gPARAMS02, to build amounts, and a
' captured entry replaces the computed amount with its typed values. Several methods share
' accumulators: p_42 and p_45 add to PSGR, p_42 and p_42A both write EX42, and p_44 and p_44A
' build EX44, so the calling order decides the final values. Each method catches its own
' exceptions and shows them in a message box, so a failure leaves the collection with whatever was
' written before it.
Option Explicit On
Imports LORVAVEX.ESPIRIT.SQL

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Gives 40A an amount prorated over the paid days for a fixed set of positions, and zeroes it
    ''' when any DAUS or DIASS days exist. When nothing is captured and no rule applies, 40A.Total
    ''' keeps the value it came in with.
    ''' </summary>
    Public Function p_40A_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_COLLECTION_CONCEPTOS
        Dim TRB As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Dim SQL As String
        Dim MyRows() As DataRow
        Dim BaseExento As Double
        Dim DiasNoPagados As Double
        Try
            X = mCONCEPTOS
            TRB = mTRABAJADOR
            PER = mPERIODO
            ' Unpaid days here count only DAUS, DIPE and DIASS, a shorter list than p_41 and p_42
            ' use.
            DiasNoPagados = X("DAUS").Total + X("DIPE").Total + X("DIASS").Total
            Dim DiasAntiguedad As Double
            ' Paid days are DVIG+DICG+DVAC+DPEND minus the unpaid days; for example 15 days with 1
            ' day of DAUS gives 14.
            DiasAntiguedad = X("DVIG").Total + X("DICG").Total + X("DVAC").Total + X("DPEND").Total - DiasNoPagados
            Dim BaseIMSS As Double
            Dim VALOR As Double
            BaseIMSS = TRB.SueldoDiario * DiasNoPagados
            VALOR = X("01").Total + X("05").Total + X("06B").Total
            VALOR = VALOR - BaseIMSS
            ' A captured entry takes Cap1 as is and skips the exclusion list and the position and
            ' absence checks below.
            If X("40A").Capturado Then
                X("40A").Total = X("40A").Cap1
            Else

                ' InStr returns a position, so any match ends the method with 40A.Total unchanged
                ' and Exento and Gravado not set. Wrapping the key in commas makes "12" not match
                ' inside ",123,", so the settings list has to start and end with a comma.
                If InStr(gPARAMS02.Trab_p_punt, "," & TRB.Clave.Trim & ",") Then Exit Function
                ' Both parts must hold: factor category "S" and a position key in the fixed list;
                ' the same list appears in p_41A.
                If TRB.CategoriaFactor = "S" And InStr(",0319F,0204A,0204D,0202,0203,0204C,1103,1104,0319B,0319C,0204B,", "," & TRB.ClavePuesto.Trim & ",") > 0 Then
                    ' Example: PremioPuntualidadSc 300, a 15-day period and 14 paid days gives 300
                    ' / 15 * 14 = 280.
                    X("40A").Total = gPARAMS02.PremioPuntualidadSc / PER.Dias * DiasAntiguedad
                End If
                ' Runs after the calculation, so one day of DAUS or DIASS clears the amount; DIPE
                ' days only shorten the proration.
                If X("DAUS").Total + X("DIASS").Total > 0 Then X("40A").Total = 0

            End If
            ' The whole amount is taxable.
            X("40A").Exento = 0
            X("40A").Gravado = X("40A").Total - X("40A").Exento



        Catch EX As Exception
            MessageBox.Show("p_40A_PREMIO_PUNTUALIDAD_: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gives 41 either a fixed amount or a percentage of pay when the worker has SUNE, is not on
    ''' pay type "4" or "5", earns more than the general minimum daily wage and is in factor
    ''' category "C". Any failed condition leaves 41.Total at its incoming value.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_COLLECTION_CONCEPTOS
        Dim TRB As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Dim SQL As String
        Dim MyRows() As DataRow
        Dim MontoExento As Double
        Try
            X = mCONCEPTOS
            TRB = mTRABAJADOR
            PER = mPERIODO
            Dim DiasNoPagados As Double
            ' This unpaid-day list adds DIAST, DINCAP and DIASM to the one used for 40A and 41A.
            DiasNoPagados = X("DAUS").Total + X("DIPE").Total + X("DIAST").Total + X("DINCAP").Total + X("DIASM").Total + X("DIASS").Total
            Dim BaseIMSS As Double
            Dim VALOR As Double
            BaseIMSS = TRB.SueldoDiario * DiasNoPagados
            ' The percentage base is 01+05+20+06B minus the daily wage times unpaid days; for
            ' example 3000+200 with a daily wage of 200 and 1 unpaid day gives 3000.
            VALOR = X("01").Total + X("05").Total + X("20").Total + X("06B").Total
            VALOR = VALOR - BaseIMSS
            If X("41").Capturado Then

                X("41").Total = X("41").Cap1


            Else
                ' Uses the attendance exclusion list; a match exits before Exento and Gravado are
                ' set.
                If InStr(gPARAMS02.Trab_p_asis, "," & TRB.Clave.Trim & ",") Then Exit Function
                If X("SUNE").Total > 0 Then
                    If TRB.ClaveTipoNomina.Trim <> "4" And TRB.ClaveTipoNomina.Trim <> "5" Then
                        If TRB.SueldoDiario > gPARAMS02.SalarioMinimoDf Then
                            MontoExento = IIf(X("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If TRB.CategoriaFactor = "C" Then
                                ' A nonzero fixed amount PremioAsistenciaCc wins over the
                                ' percentage.
                                If gPARAMS02.PremioAsistenciaCc <> 0 Then
                                    X("41").Total = gPARAMS02.PremioAsistenciaCc
                                Else
                                    ' With both settings at zero, Total stays at its incoming
                                    ' value; example: a base of 3000 and PremioAsistenciaCp 0.1
                                    ' gives 300.
                                    If gPARAMS02.PremioAsistenciaCp <> 0 Then X("41").Total = VALOR * gPARAMS02.PremioAsistenciaCp
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            X("41").Exento = 0
            X("41").Gravado = X("41").Total - X("41").Exento
        Catch EX As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same proration as p_40A but with PremioAsistenciaSc, the attendance exclusion list and no
    ''' zeroing on DAUS or DIASS days.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_COLLECTION_CONCEPTOS
        Dim TRB As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Dim DiasNoPagados As Double
        Try
            X = mCONCEPTOS
            TRB = mTRABAJADOR
            PER = mPERIODO
            DiasNoPagados = X("DAUS").Total + X("DIPE").Total + X("DIASS").Total
            Dim DiasAntiguedad As Double
            DiasAntiguedad = X("DVIG").Total + X("DICG").Total + X("DVAC").Total + X("DPEND").Total - DiasNoPagados
            Dim BaseIMSS As Double
            Dim VALOR As Double
            BaseIMSS = TRB.SueldoDiario * DiasNoPagados
            VALOR = X("01").Total + X("05").Total + X("06B").Total
            VALOR = VALOR - BaseIMSS
            If X("41A").Capturado Then
                X("41A").Total = X("41A").Cap1
            Else
                ' Shares Trab_p_asis with p_41 and p_43, so one list entry stops all three.
                If InStr(gPARAMS02.Trab_p_asis, "," & TRB.Clave.Trim & ",") Then Exit Function
                ' Same fixed position list as in p_40A.
                If TRB.CategoriaFactor = "S" And InStr(",0319F,0204A,0204D,0202,0203,0204C,1103,1104,0319B,0319C,0204B,", "," & TRB.ClavePuesto.Trim & ",") > 0 Then
                    X("41A").Total = gPARAMS02.PremioAsistenciaSc / PER.Dias * DiasAntiguedad
                End If
            End If
            X("41A").Exento = 0
            X("41A").Gravado = X("41A").Total - X("41A").Exento
        Catch EX As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the worker's 42 contribution as a percentage of pay, capped by a monthly limit
    ''' prorated by paid days, and splits off the exempt part against a yearly limit reduced by what
    ''' the EX42 annual entry has already taken.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_COLLECTION_CONCEPTOS
        Dim TRB As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim SalarioDiarioUMA As Double
        Dim SalarioDiarioUMAEXENTO As Double
        Dim ExentoAnual As Double
        Dim AhorroMensual As Double
        Dim TotalDias As Integer
        Dim AhorroEmpleado As Double
        Dim DiasNoPagados As Double
        Dim DiasPagados As Double
        Dim DIASAPAGAR As Double
        Dim BaseIMSS As Double
        Dim PorcentajeEmpleado As Double
        Dim Monto5 As Double
        Try
            PER = mPERIODO
            TRB = mTRABAJADOR
            X = mCONCEPTOS
            ANUALES = mANUALES
            ' The captured values are written here, and below Total becomes Cap1 again while
            ' Exento is recomputed against the yearly limit.
            If X("42").Capturado Then
                X("42").Total = X("42").Cap1
                X("42").Exento = X("42").Cap3
                X("42").Gravado = X("42").Total - X("42").Exento
            End If
            SalarioDiarioUMA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SalarioDiarioUMAEXENTO = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            TotalDias = PER.Dias
            DiasNoPagados = X("DAUS").Total + X("DIPE").Total + X("DIAST").Total + X("DINCAP").Total + X("DIASM").Total + X("DIASS").Total
            DiasPagados = X("DVIG").Total + X("DVAC").Total + X("DICG").Total
            DiasPagados = DiasPagados - DiasNoPagados
            DIASAPAGAR = X("DVIG").Total + X("DVAC").Total + X("DICG").Total
            DIASAPAGAR = DIASAPAGAR - DiasNoPagados
            ' The limit is a daily base times 30 * 10 * 0.13, which is 39 times the daily base; a
            ' base of 100 gives 3900.
            AhorroMensual = SalarioDiarioUMA * 30 * 10 * 0.13
            ' Prorated to a 30-day month: 3900 / 30 * 15 paid days = 1950.
            AhorroMensual = AhorroMensual / 30 * DiasPagados
            ' Uses the daily base picked by Exento_UMA, which may differ from the one picked by
            ' AplicaUma above.
            ExentoAnual = SalarioDiarioUMAEXENTO * 30 * 10 * 0.13
            ' Subtracts the exempt amount already taken this year and floors at zero, so once the
            ' year's limit is used up every later contribution is fully taxable.
            ExentoAnual = ExentoAnual - ANUALES("EX42").AcumuladoMensual
            ExentoAnual = IIf(ExentoAnual <= 0, 0, ExentoAnual)

            BaseIMSS = TRB.SueldoDiario * DiasNoPagados

            If X("42").Capturado Then
                AhorroEmpleado = X("42").Cap1
                If AhorroEmpleado > ExentoAnual Then
                    X("42").Exento = ExentoAnual
                Else
                    X("42").Exento = AhorroEmpleado
                End If
            Else
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & TRB.ClaveDepartamento.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & TRB.ClavePuesto.Trim & ",") Then Exit Function
                ' The first character of the worker type picks the rate: "S" uses FondoAhorroSp,
                ' anything else FondoAhorroCp.
                If Mid(TRB.TipoTrabajador.Trim, 1, 1) = "S" Then
                    PorcentajeEmpleado = gPARAMS02.FondoAhorroSp
                Else
                    PorcentajeEmpleado = gPARAMS02.FondoAhorroCp
                End If
                ' Takes 01+14+20+06B less the daily wage times unpaid days, times the rate; 05 is
                ' added apart so that only a zero or positive 05 counts.
                AhorroEmpleado = (X("01").Total + X("14").Total + X("20").Total + X("06B").Total - BaseIMSS) * PorcentajeEmpleado
                If X("05").Total >= 0 Then Monto5 = X("05").Total * PorcentajeEmpleado
                AhorroEmpleado += Monto5
                ' Example: pay 4000 at 0.1 gives 400, under a 1950 limit, so 400 stays.
                If AhorroEmpleado > AhorroMensual Then AhorroEmpleado = AhorroMensual
                ' The exempt part is the smaller of the contribution and what is left of the
                ' yearly limit.
                If AhorroEmpleado > ExentoAnual Then
                    X("42").Exento = ExentoAnual
                Else
                    X("42").Exento = AhorroEmpleado
                End If
            End If
            X("42").Total = AhorroEmpleado
            X("EX42").Total = X("42").Exento
            ' Adds the taxable part to PSGR instead of assigning it, so PSGR has to start at zero
            ' for each worker, and p_PSGR_PrevisionSocialGravable must run later to set its
            ' Gravado.
            X("PSGR").Total += X("42").Total - X("EX42").Total
        Catch EX As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gives 42A only a captured amount, always fully exempt, and copies it into EX42.
    ''' </summary>
    Public Function p_42A_INT_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_COLLECTION_CONCEPTOS
        Dim TRB As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Try
            PER = mPERIODO
            TRB = mTRABAJADOR
            X = mCONCEPTOS
            ' Takes the first nonzero of Cap1, Cap2 and Cap3, or zero; without a capture Total
            ' keeps its incoming value.
            If X("42A").Capturado Then
                If X("42A").Cap1 <> 0 Then
                    X("42A").Total = X("42A").Cap1
                ElseIf X("42A").Cap2 <> 0 Then
                    X("42A").Total = X("42A").Cap2
                Else
                    If X("42A").Cap3 <> 0 Then
                        X("42A").Total = X("42A").Cap3
                    Else
                        X("42A").Total = 0
                    End If
                End If
            End If
            ' Assigns EX42 rather than adding, so running this after p_42 replaces the exempt
            ' amount p_42 stored there.
            X("EX42").Total = X("42A").Total
            X("42A").Exento = X("42A").Total
            X("42A").Gravado = 0
        Catch EX As Exception
            MessageBox.Show("p_42A_INT_FONDO_AHORRO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 43 like p_42's contribution, but at a fixed 0.13 rate, capped at half the monthly
    ''' limit, and fully taxable.
    ''' </summary>
    Public Function p_43_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim X As CLS_COLLECTION_CONCEPTOS
        Dim TRB As CLS_TRABAJADORc
        Dim PER As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim SalarioDiarioUMA As Double
        Dim SalarioDiarioUMAEXENTO As Double
        Dim ExentoAnual As Double
        Dim AhorroMensual As Double
        Dim TotalDias As Integer
        Dim AhorroEmpleado As Double
        Dim DiasNoPagados As Double
        Dim DiasPagados As Double
        Dim DIASAPAGAR As Double
        Dim BaseIMSS As Double
        Dim PorcentajeEmpleado As Double
        Dim Monto5 As Double
        Try
            PER = mPERIODO
            TRB = mTRABAJADOR
            X = mCONCEPTOS
            ANUALES = mANUALES
            SalarioDiarioUMA = IIf(mCONCEPTOS("43").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SalarioDiarioUMAEXENTO = IIf(mCONCEPTOS("43").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Example: a daily base of 100 gives 100 * 30 * 10 * 0.13 = 3900, and halving gives
            ' 1950.
            AhorroMensual = SalarioDiarioUMA * 30 * 10 * 0.13
            ' Unlike p_42, this cap is not prorated by paid days.
            AhorroMensual = AhorroMensual / 2
            ExentoAnual = SalarioDiarioUMAEXENTO * 30 * 10 * 0.13
            ExentoAnual = IIf(ExentoAnual <= 0, 0, ExentoAnual)
            TotalDias = PER.Dias
            DiasNoPagados = X("DAUS").Total + X("DIPE").Total + X("DIAST").Total + X("DINCAP").Total + X("DIASM").Total + X("DIASS").Total
            DiasPagados = X("DVIG").Total + X("DVAC").Total + X("DICG").Total
            DiasPagados = DiasPagados - DiasNoPagados
            DIASAPAGAR = X("DVIG").Total + X("DVAC").Total + X("DICG").Total
            DIASAPAGAR = DIASAPAGAR - DiasNoPagados
            BaseIMSS = TRB.SueldoDiario * DiasNoPagados
            If X("43").Capturado Then
                AhorroEmpleado = X("43").Cap1
            Else

                ' Any of the four exclusion lists ends the method and leaves 43 untouched.
                If InStr(gPARAMS02.Trab_p_punt, "," & TRB.Clave.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.Trab_p_asis, "," & TRB.Clave.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & TRB.ClaveDepartamento.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & TRB.ClavePuesto.Trim & ",") Then Exit Function
                ' Without SUNE the contribution stays zero, and unlike the exits above it still
                ' writes 43.Total = 0 below.
                If X("SUNE").Total > 0 Then

                    ' Both branches set 0.13, so the worker type does not change the rate here.
                    If Mid(TRB.TipoTrabajador.Trim, 1, 1) = "S" Then
                        PorcentajeEmpleado = 0.13
                    Else
                        PorcentajeEmpleado = 0.13
                    End If
                    ' Same base as p_42: 01+14+20+06B less the daily wage times unpaid days, with
                    ' a zero or positive 05 added apart.
                    AhorroEmpleado = (X("01").Total + X("14").Total + X("20").Total + X("06B").Total - BaseIMSS) * PorcentajeEmpleado
                    If X("05").Total >= 0 Then Monto5 = X("05").Total * PorcentajeEmpleado
                    AhorroEmpleado += Monto5
                    If AhorroEmpleado > AhorroMensual Then AhorroEmpleado = AhorroMensual
                End If
            End If
            ' The whole amount is taxable; nothing is added to PSGR.
            X("43").Total = AhorroEmpleado
            X("43").Exento = 0
            X("43").Gravado = X("43").Total - X("43").Exento

        Catch EX As Exception
            MessageBox.Show("p_43_FONDO_AHORRO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out 44 from a captured amount or from the balance stored under "54" in mSALDOS, all
    ''' exempt.
    ''' </summary>
    Public Overridable Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim C44 As CLS_CONCEPTO
            C44 = mCONCEPTOS("44")
            ' The first nonzero of Cap1, Cap2 and Cap3 wins, else zero.
            If C44.Capturado Then
                If C44.Cap1 <> 0 Then
                    C44.Total = C44.Cap1
                ElseIf C44.Cap2 <> 0 Then
                    C44.Total = C44.Cap2
                Else
                    If C44.Cap3 <> 0 Then
                        C44.Total = C44.Cap3
                    Else
                        C44.Total = 0
                    End If
                End If
            Else
                ' With no "54" balance, Total keeps its incoming value.
                If mSALDOS("54") IsNot Nothing Then
                    C44.Total = mSALDOS("54").Saldo
                End If
            End If
            C44.Exento = C44.Total
            C44.Gravado = C44.Total - C44.Exento
            ' Assigns EX44, so this has to run before p_44A, which adds to it.
            mCONCEPTOS("EX44").Total = C44.Exento
        Catch EX As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_44 but reads the "54A" balance and adds its exempt amount to EX44.
    ''' </summary>
    Public Overridable Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C44A As CLS_CONCEPTO
            C44A = mCONCEPTOS("44A")
            If C44A.Capturado Then
                If C44A.Cap1 <> 0 Then
                    C44A.Total = C44A.Cap1
                ElseIf C44A.Cap2 <> 0 Then
                    C44A.Total = C44A.Cap2
                Else
                    If C44A.Cap3 <> 0 Then
                        C44A.Total = C44A.Cap3
                    Else
                        C44A.Total = 0
                    End If
                End If
            Else
                If mSALDOS("54A") IsNot Nothing Then
                    C44A.Total = mSALDOS("54A").Saldo
                End If
            End If
            C44A.Exento = C44A.Total
            C44A.Gravado = C44A.Total - C44A.Exento
            ' If p_44 runs after this, its assignment drops this amount from EX44.
            mCONCEPTOS("EX44").Total += C44A.Exento
        Catch EX As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 45 as a percentage of pay, capped by a daily base times paid days, and splits off
    ''' the exempt part against a monthly limit reduced by the EX49 amount already taken.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRB As CLS_TRABAJADORc
        Dim X As CLS_COLLECTION_CONCEPTOS
        Dim PER As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim SalarioBase As Double
        Dim SalarioDiarioUMA As Double
        Dim SalarioDiarioUMAEXENTO As Double
        Dim DiasPagados As Double
        Dim ExentoAnual As Double
        Dim ExentoMensual As Double
        Dim BaseMensual As Double
        Dim ValeActual As Double
        Dim ValeEmpleado As Double
        Dim DiasNoPagados As Double
        Dim DIASAPAGAR As Double
        Dim PorcentajeEmpleado As Double
        Dim MontoExento As Double
        Try
            PER = mPERIODO
            TRB = mTRABAJADOR
            X = mCONCEPTOS
            ANUALES = mCONCEPTOSANUALES
            DiasNoPagados = X("DAUS").Total + X("DIPE").Total + X("DIAST").Total + X("DINCAP").Total + X("DIASM").Total + X("DIASS").Total
            DiasPagados = X("DVIG").Total + X("DVAC").Total + X("DICG").Total
            DiasPagados = DiasPagados - DiasNoPagados
            DIASAPAGAR = X("DVIG").Total + X("DVAC").Total + X("DICG").Total
            DIASAPAGAR = DIASAPAGAR - DiasNoPagados
            SalarioDiarioUMA = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SalarioDiarioUMAEXENTO = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The two steps reduce to daily base times paid days; 100 * 30 / 30 * 15 gives 1500.
            ExentoAnual = SalarioDiarioUMA * 30
            ExentoAnual = ExentoAnual / 30 * DiasPagados
            ' The monthly limit is 30 times the daily base picked by Exento_UMA, less the EX49
            ' amount already taken, floored at zero and then rounded.
            ExentoMensual = SalarioDiarioUMAEXENTO * 30
            ' Example: 3000 less 2800 already taken leaves 200 exempt room.
            ExentoMensual = ExentoMensual - ANUALES("EX49").AcumuladoMensual
            ExentoMensual = IIf(ExentoMensual <= 0, 0, ExentoMensual)
            ExentoMensual = Redondea(ExentoMensual)
            If X("45").Capturado Then
                ValeEmpleado = X("45").Cap1
                If ValeEmpleado > ExentoMensual Then
                    MontoExento = ExentoMensual
                Else
                    MontoExento = ValeEmpleado
                End If
            Else

                ' The first character of the worker type picks ValesDespensaSp for "S",
                ' ValesDespensaCp otherwise.
                If Mid(TRB.TipoTrabajador.Trim, 1, 1) = "S" Then
                    PorcentajeEmpleado = gPARAMS02.ValesDespensaSp
                Else
                    PorcentajeEmpleado = gPARAMS02.ValesDespensaCp
                End If
                ' The base is the sum of eleven pay concepts with no unpaid-day deduction; a
                ' negative 05 lowers it here, unlike in p_42.
                ValeEmpleado = (X("01").Total + X("06").Total + X("06C").Total + X("06A").Total + X("06B").Total + X("02B").Total + X("02C").Total + X("02D").Total + X("05").Total + X("14").Total + X("20").Total) * PorcentajeEmpleado
                ValeEmpleado = Redondea(ValeEmpleado)
                ' The rounded amount is capped at the day-prorated limit; 400 under 1500 stays
                ' 400.
                If ValeEmpleado > ExentoAnual Then ValeEmpleado = ExentoAnual
                ' The exempt part is the smaller of the voucher and the monthly room; with 200 of
                ' room, 200 of the 400 is exempt.
                If ValeEmpleado > ExentoMensual Then
                    MontoExento = ExentoMensual
                Else
                    MontoExento = ValeEmpleado
                End If
            End If

            ' A zero or negative voucher writes nothing, so 45, EX49 and PSGR keep their incoming
            ' values; a captured zero is handled the same way.
            If ValeEmpleado > 0 Then
                X("45").Total = ValeEmpleado
                X("EX49").Total = MontoExento
                X("45").Exento = MontoExento
                ' Adds the taxable part to PSGR, so p_PSGR_PrevisionSocialGravable must run after
                ' this; 45.Gravado is not set here.
                X("PSGR").Total += X("45").Total - X("45").Exento
            End If

        Catch EX As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & TRB.Clave.Trim & "): " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gives 46 only a captured amount, first nonzero capture wins, fully taxable; otherwise its
    ''' Total is kept.
    ''' </summary>
    Public Overridable Function p_46_Ajuste_Neto_Ant(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C46 As CLS_CONCEPTO
            C46 = mCONCEPTOS("46")
            If C46.Capturado Then
                If C46.Cap1 <> 0 Then
                    C46.Total = C46.Cap1
                ElseIf C46.Cap2 <> 0 Then
                    C46.Total = C46.Cap2
                Else
                    If C46.Cap3 <> 0 Then
                        C46.Total = C46.Cap3
                    Else
                        C46.Total = 0
                    End If
                End If
            End If
            ' The amount counts as fully taxable.
            C46.Exento = 0
            C46.Gravado = C46.Total
        Catch EX As Exception
            MessageBox.Show("p_46_Ajuste_Neto_Ant : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' Keeps 50 only when captured with Cap1 or Cap2 nonzero and Cap3 zero, and then pays Cap1 +
    ''' Cap2.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Example: Cap1 100, Cap2 50, Cap3 0 gives 150; a nonzero Cap3 sends the entry to
                ' the else branch.
                If .Item("50").Capturado = True And (.Item("50").Cap1 <> 0 Or .Item("50").Cap2 <> 0) And .Item("50").Cap3 = 0 Then
                    .Item("50").Total = .Item("50").Cap1 + .Item("50").Cap2
                    .Item("50").Gravado = .Item("50").Total
                    .Item("50").Exento = 0
                Else
                    ' Clears the captured values as well as Total, so any other case removes what
                    ' was typed for 50.
                    .Item("50").Cap1 = 0
                    .Item("50").Cap2 = 0
                    .Item("50").Cap3 = 0
                    .Item("50").Total = 0
                End If
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finishes PSGR: a capture replaces the total that p_42 and p_45 added up, otherwise that
    ''' total stays, and all of it is taxable.
    ''' </summary>
    Public Function p_PSGR_PrevisionSocialGravable(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CPSGR As CLS_CONCEPTO
            CPSGR = mCONCEPTOS("PSGR")
            ' The first nonzero of Cap1, Cap2 and Cap3 wins, else zero.
            If CPSGR.Capturado Then
                If CPSGR.Cap1 <> 0 Then
                    CPSGR.Total = CPSGR.Cap1
                ElseIf CPSGR.Cap2 <> 0 Then
                    CPSGR.Total = CPSGR.Cap2
                Else
                    If CPSGR.Cap3 <> 0 Then
                        CPSGR.Total = CPSGR.Cap3
                    Else
                        CPSGR.Total = 0
                    End If
                End If
            End If
            CPSGR.Exento = 0
            CPSGR.Gravado = CPSGR.Total - CPSGR.Exento
        Catch EX As Exception
            MessageBox.Show("p_PSGR_PrevisionSocialGravable : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into 890Z; without a capture nothing changes, and Exento and Gravado
    ''' are not set.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRB As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If X("890Z").Capturado Then
                X("890Z").Total = X("890Z").Cap1
            End If
        Catch EX As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_890Z_AJUSTE_, for deduction 590Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRB As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If X("590Z").Capturado Then
                X("590Z").Total = X("590Z").Cap1
            End If
        Catch EX As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs the table-based tax calculation, then moves a negative 51A result into 82 as a positive
    ''' amount.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Example: 51A of -120 sets 82 to 120; a zero or positive 51A leaves 82 unchanged.
            If mCONCEPTOS("51A").Total < 0 Then
                mCONCEPTOS("82").Total = mCONCEPTOS("51A").Total * -1
            End If
        Catch EX As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & EX.Message)
        End Try
    End Function

End Class
