' Computes the concept amounts of a finiquito calculation, writing Total, Exento, Gravado and Cap
' values into one shared CLS_COLLECTION_CONCEPTOS keyed by codes such as "10", "30" or "32". Most
' methods follow one shape: when a concept is marked Capturado its Cap1, Cap2 or Cap3 decides the
' total; otherwise the total comes from the worker's daily salary, dates, balances in the saldos
' collection or fields of the finiquito record. Accumulator entries in the same collection (PGR1,
' PGR2, PGR3, EXEN, EX44) gather taxable and exempt parts as concepts are priced, so later steps
' such as the tax step and the totals read what earlier steps wrote. ProcesarCalculoFiniquito
' fixes that order. Each method here traps its own exceptions with a message box and returns, so a
' failing concept stops early while the run goes on.
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Minetra
Imports Minetra_Logic
Imports Minetra.FuncionesGlobales
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.logica_negocio
Imports LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_ZENRANOR_fin
    Inherits CLS_ZENRANOR
    Private OPERACION As String
    '*****************************************************************************************
    '*       CONCEPTOS DE FINIQUITO
    '*****************************************************************************************

    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Prices concepts 10, 11, 17 and 18 from the daily salary and splits 10, 17 and 18 into
        ' exempt and taxable parts. Those three share one exempt limit in the order 10, then 17,
        ' then 18, each later one getting only what EX10 and EX17 left. Taxable parts are added to
        ' PGR1, and EX10, EX17 and EX18 are added to EXEN at the end. Concept 11 is always fully
        ' taxable.
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim RowsSDSistema As Integer, SalarioMinimo As Double, IIFINJUS As Integer
        Dim LimiteHExtras As Double
        Try
            ' Only 10, 11 and EX10 start from zero here, so rerunning over the same collection
            ' does not stack their totals.
            CONCEPTOS("10").Total = 0.0 : CONCEPTOS("11").Total = 0.0 : CONCEPTOS("EX10").Total = 0.0
            ' IIFINJUS doubles the exempt limit when concept 10's Cap1 is 9 or more; below 9 the
            ' factor is 1.
            IIFINJUS = IIf(CONCEPTOS("10").Cap1 < 9, 1, 2)
            'LAS HORAS EXTRAS DENTRO DE CTO NO SE PIDEN EN FINIQUNITO PERO LAS DEJO PARA PODER CALCULAR LA PRIMA DOMICILIO
            If CONCEPTOS("10").Capturado Then
                ' Example: SueldoDiario 400 and Cap1 6 give 400/8*2*6 = 600. With
                ' GetSalarioMinimo_ returning 250 and factor 1 the limit is 250*5 = 1250; half of
                ' 600 is 300, which fits, so EX10, Exento and Gravado are all 300 and PGR1 grows
                ' by 300.
                SalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                LimiteHExtras = SalarioMinimo * 5 * IIFINJUS
                CONCEPTOS("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * CONCEPTOS("10").Cap1
                ' When SueldoDiario does not exceed the GetSalarioMinimo_ value the whole amount
                ' is exempt and nothing is added to PGR1.
                If TRABAJADOR.SueldoDiario <= SalarioMinimo Then
                    CONCEPTOS("EX10").Total = CONCEPTOS("10").Total
                    CONCEPTOS("10").Exento = CONCEPTOS("10").Total
                    CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                Else
                    ' Otherwise half the amount is exempt up to LimiteHExtras, and everything
                    ' above the exempt part goes to PGR1 as taxable.
                    If CONCEPTOS("10").Total / 2 <= LimiteHExtras Then
                        CONCEPTOS("EX10").Total = CONCEPTOS("10").Total / 2
                        CONCEPTOS("PGR1").Total += CONCEPTOS("10").Total / 2
                        CONCEPTOS("10").Exento = CONCEPTOS("10").Total / 2
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                    Else
                        CONCEPTOS("EX10").Total = LimiteHExtras
                        CONCEPTOS("PGR1").Total += (CONCEPTOS("10").Total - LimiteHExtras)
                        CONCEPTOS("10").Exento = LimiteHExtras
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                    End If
                End If
            End If 'End (Concepto Capturado)

            If CONCEPTOS("11").Capturado Then
                ' Example: SueldoDiario 400 and Cap1 2 give 400/8*3*2 = 300, all of it taxable and
                ' added to PGR1.
                CONCEPTOS("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * CONCEPTOS("11").Cap1
                CONCEPTOS("PGR1").Total += CONCEPTOS("11").Total
                CONCEPTOS("11").Exento = 0
                CONCEPTOS("11").Gravado = CONCEPTOS("11").Total - CONCEPTOS("11").Exento
            End If

            '*****************************************************************
            'LO PAGARON COMO PROYECTADAS
            If CONCEPTOS("17").Capturado Then
                SalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                LimiteHExtras = SalarioMinimo * 5 * IIFINJUS
                ' Unlike concept 10 there is no division by 8: the rate is SueldoDiario times 2
                ' per unit of Cap1.
                CONCEPTOS("17").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS("17").Cap1
                If TRABAJADOR.SueldoDiario <= SalarioMinimo Then
                    CONCEPTOS("EX17").Total = CONCEPTOS("17").Total
                    CONCEPTOS("17").Exento = CONCEPTOS("17").Total
                    CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                Else
                    ' Adding EX10 to the test keeps the exempt parts of 10 and 17 together within
                    ' LimiteHExtras. Example with limit 1250 and EX10 300: a 17 total of 1000
                    ' gives 500 + 300 = 800, so EX17 is 500.
                    If CONCEPTOS("17").Total / 2 + CONCEPTOS("EX10").Total <= LimiteHExtras Then
                        CONCEPTOS("EX17").Total = CONCEPTOS("17").Total / 2
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("17").Total / 2
                        CONCEPTOS("17").Exento = CONCEPTOS("17").Total / 2
                        CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                    Else
                        ' With a 17 total of 2000, 1000 + 300 exceeds 1250, so EX17 is 1250 - 300
                        ' = 950 and PGR1 and Gravado get 1050. When EX10 has already used the
                        ' whole limit, EX17 and Exento record 0.01 instead of zero or a negative
                        ' value.
                        CONCEPTOS("EX17").Total = IIf((LimiteHExtras - CONCEPTOS("EX10").Total) <= 0, 0.01, (LimiteHExtras - CONCEPTOS("EX10").Total))
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("17").Total - CONCEPTOS("EX17").Total)
                        CONCEPTOS("17").Exento = IIf((LimiteHExtras - CONCEPTOS("EX10").Total) <= 0, 0.01, LimiteHExtras - CONCEPTOS("EX10").Total)
                        CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                    End If
                End If
            End If

            ' LO PAGARON COMO DOBLES

            If CONCEPTOS("18").Capturado Then
                SalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                LimiteHExtras = SalarioMinimo * 5 * IIFINJUS
                CONCEPTOS("18").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS("18").Cap1
                If TRABAJADOR.SueldoDiario <= SalarioMinimo Then
                    CONCEPTOS("EX18").Total = CONCEPTOS("18").Total
                    CONCEPTOS("18").Exento = CONCEPTOS("18").Total
                    CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                Else
                    ' Same rule as concept 17, but the room left is the limit minus both EX10 and
                    ' EX17, with the same 0.01 floor when nothing is left.
                    If (CONCEPTOS("18").Total / 2 + CONCEPTOS("EX10").Total + CONCEPTOS("EX17").Total) <= LimiteHExtras Then
                        CONCEPTOS("EX18").Total = CONCEPTOS("18").Total / 2
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("18").Total / 2
                        CONCEPTOS("18").Exento = CONCEPTOS("18").Total / 2
                        CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                    Else
                        CONCEPTOS("EX18").Total = IIf((LimiteHExtras - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total) <= 0.0, 0.01, (LimiteHExtras - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total))
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("18").Total - CONCEPTOS("EX18").Total)
                        CONCEPTOS("18").Exento = IIf((LimiteHExtras - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total) <= 0.0, 0.01, (LimiteHExtras - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total))
                        CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                    End If
                End If
            End If

            ' EXEN is added to rather than assigned, so it keeps whatever earlier concepts already
            ' put there.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX10").Total : CONCEPTOS("EXEN").Total += CONCEPTOS("EX17").Total : CONCEPTOS("EXEN").Total += CONCEPTOS("EX18").Total

        Catch ex As Exception
            ' The message box ends the method normally, so ProcesarCalculoFiniquito goes on to the
            ' next concept.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 20A as days times SueldoDiario and hands the day count to concept 21 for
    ''' p_21_PRIMA_VACACIONAL_FIN_, which must run afterwards. A captured 20A takes Cap1 as days or
    ''' Cap2 as an amount. Otherwise key F09 takes a day count from FactoresDiferentes by years of
    ''' service, and every other key adds the days accrued since the last anniversary to the pending
    ''' balance from GetSaldoDiasVacaciones.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim DiasVac As Integer, SaldoVac As Double, VacProporcionales As Double, FINVacProporcion As Double, factor As Double, Anio As Integer
        Dim MontoPrimaVacacional As Double
        Dim VacProporcion As Double, Dias As Integer, MontoVacaciones As Double, FechaAniversario As Date
        Try


            If CONCEPTOS("20A").Capturado Then
                If CONCEPTOS("20A").Cap1 <> 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap1 * TRABAJADOR.SueldoDiario
                ElseIf CONCEPTOS("20A").Cap2 <> 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap2
                Else
                    CONCEPTOS("20A").Total = 0
                End If
                ' The captured amount is fully taxable and is added to PGR1.
                CONCEPTOS("PGR1").Total += CONCEPTOS("20A").Total
                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    SaldoVac = CLS_TRABAJADORc.GetSaldoDiasVacaciones(TRABAJADOR.Clave.Trim)
                    ' The accrual window starts on the date fnUltimoAniversario gives for the hire
                    ' date; if that date is after FechaBaja, the window starts one year earlier.
                    FechaAniversario = fnUltimoAniversario(TRABAJADOR.FechaIngreso)
                    If TRABAJADOR.FechaBaja < FechaAniversario Then
                        FechaAniversario = DateAdd(DateInterval.Year, -1, FechaAniversario)
                    End If
                    ' Both ends count, so a window starting on the termination date has 1 day.
                    Dias = DateDiff(DateInterval.Day, FechaAniversario, TRABAJADOR.FechaBaja) + 1
                    ' Example: PrestacionVacaciones 12, a 73-day window and a pending balance of 3
                    ' give 3 + 12/365*73 = 5.4 days, and at SueldoDiario 400 a Total of 2160, all
                    ' taxable and added to PGR1.
                    factor = TRABAJADOR.PrestacionVacaciones / 365
                    VacProporcionales = SaldoVac
                    VacProporcionales = VacProporcionales + (factor * Dias)
                    MontoVacaciones = VacProporcionales * TRABAJADOR.SueldoDiario
                    MontoPrimaVacacional = (MontoVacaciones + CONCEPTOS("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)
                    CONCEPTOS("20A").Cap1 = VacProporcionales
                    CONCEPTOS("20A").Total = MontoVacaciones
                    CONCEPTOS("PGR1").Total += MontoVacaciones
                    CONCEPTOS("20A").Exento = 0
                    CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Years of service for F09 are the inclusive days divided by 365 and rounded,
                    ' so 548 days give about 1.50 and become 2. A result of 0 is raised to 1, so
                    ' the lookup always asks for at least one year.
                    Anio = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Anio = Math.Round((Anio / 365), 0)
                    Anio = Decimal.Truncate(Anio)
                    Anio = IIf(Anio <= 0, 1, Anio)
                    VacProporcion = 0
                    ' Only the first row is used, and a null VACACIONES_DIF gives 0 days. An empty
                    ' table also gives 0 days.
                    Dim SDSD As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anio)
                    If Not SDSD Is Nothing AndAlso SDSD.Rows.Count > 0 Then
                        Dim drSDSD As DataRow = SDSD.Rows(0)
                        VacProporcion = IIf(Not IsDBNull(drSDSD("VACACIONES_DIF")), drSDSD("VACACIONES_DIF"), 0)
                    End If
                    ' Unlike the other branches, the F09 amount is not added to PGR1 here.
                    CONCEPTOS("20A").Cap1 = VacProporcion
                    CONCEPTOS("20A").Total = VacProporcion * TRABAJADOR.SueldoDiario
                    CONCEPTOS("20A").Exento = 0
                    CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
                End If
            End If

            ' Only a concept 21 that is uncaptured with Cap1 of 0 is filled in. Copying the days
            ' and setting Capturado sends p_21_PRIMA_VACACIONAL_FIN_ down its captured path. A 21
            ' that is already captured or holds its own Cap1 keeps its values.
            If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                mCONCEPTOS("21").Cap1 = CONCEPTOS("20A").Cap1
                mCONCEPTOS("21").Capturado = True
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Picks the premium calculation for concept 21. On the captured path Cap2 is first set from
    ''' TRABAJADOR.f_pvaca, then p_21_PRIMA_VACACIONAL_CAPTURADA_ runs. After
    ''' p_20A_VacacionesProporcion has run to its end, the proportional path is reached only when 21
    ''' was left uncaptured with a non-zero Cap1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, CONCEPTOSANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, PERIODO As CLS_PERIODO = mPERIODO
        Try
            If mCONCEPTOS("21").Capturado Then
                CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUAL)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUAL)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 30 and splits it against a yearly exempt limit, with the taxable part added
    ''' to PGR2. Captured values are amounts. Key F09 takes AGUINALDO_DIF days by years of service.
    ''' Other keys prorate TRABAJADOR.PrestacionAguinaldo days over the days in the termination
    ''' year, less absences and less what was already paid this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim MontoAguinaldo As Double, FechaIniAguinaldo As Date
        Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR, PERIODO As CLS_PERIODO = mPERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim sSQL As String = ""
        Dim ConceptoFalta() As DataRow, FaltasDescuento As Integer
        Dim dtAusentismos As DataTable
        Dim Retardos As Integer, SalarioMinimo30 As Double
        Dim DiasAguinaldoAño As Double, NominasAguinaldo As Integer
        Dim Anio As Integer, FALTAS As Double, faltasmax As Double
        Dim AguinaldoAcum As Double, AguinaldoCap As Double, TopeExentoAnual As Double
        Dim pSDSD As DataTable, drSDSD As DataRow
        Try
            ' Both Cap1 and Cap2 are taken as amounts here, not as days as in concept 20A.
            If CONCEPTOS("30").Capturado Then
                If CONCEPTOS("30").Cap1 <> 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap1
                ElseIf CONCEPTOS("30").Cap2 <> 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap2
                Else
                    CONCEPTOS("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' The window starts on January 1 of the termination year, not the processing
                    ' year or PERIODO's, built with New Date so no culture is involved.
                    FechaIniAguinaldo = New Date(TRABAJADOR.FechaBaja.Year, 1, 1)
                    ' A worker hired during the termination year accrues only from the hire date.
                    If TRABAJADOR.FechaIngreso >= FechaIniAguinaldo Then
                        FechaIniAguinaldo = TRABAJADOR.FechaIngreso
                    End If

                    dtAusentismos = TRABAJADOR.GetAusentismos
                    ' Without an absence table FaltasDescuento stays 0 and no days are taken off.
                    If Not dtAusentismos Is Nothing Then
                        sSQL = "(fecha_ausentismo>=#" & Format(FechaIniAguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(TRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (" & "tipo_ausentismo IN ('F','P','X','S'))"
                        ' Each row of type F, P, X or S dated inside the window counts as one day
                        ' off.
                        ConceptoFalta = dtAusentismos.Select(sSQL)
                        FaltasDescuento = ConceptoFalta.Length
                    End If

                    ' Example: a window from January 1 to March 31 of a non-leap year gives
                    ' DateDiff 89. Two absences leave 87, and the inclusive end adds 1 for 88
                    ' days. A FechaBaja before the window start gives 0.
                    Anio = DateDiff(DateInterval.Day, FechaIniAguinaldo, TRABAJADOR.FechaBaja) - FaltasDescuento
                    If TRABAJADOR.FechaBaja >= FechaIniAguinaldo Then
                        Anio = Anio + 1
                    Else
                        Anio = 0
                    End If
                    ' Continuing the example, PrestacionAguinaldo 15 gives 15/365*88 ≈ 3.62 days
                    ' and, at SueldoDiario 400, about 1446.58.
                    DiasAguinaldoAño = TRABAJADOR.PrestacionAguinaldo / 365
                    NominasAguinaldo = Anio
                    MontoAguinaldo = (DiasAguinaldoAño * NominasAguinaldo * TRABAJADOR.SueldoDiario)

                    CONCEPTOS("30").Cap1 = DiasAguinaldoAño * NominasAguinaldo
                    CONCEPTOS("30").Total = MontoAguinaldo

                    ' When concept 30 already has a yearly accumulation, only the difference is
                    ' paid, and Cap1 becomes its equivalent in days. A difference of 0 or below
                    ' leaves Cap1 at 0 and Total at that difference.
                    If ANUALES("30").AcumuladoAnual > 0 Then
                        CONCEPTOS("30").Cap1 = 0
                        CONCEPTOS("30").Total = MontoAguinaldo - ANUALES("30").AcumuladoAnual
                        If CONCEPTOS("30").Total > 0 Then
                            CONCEPTOS("30").Cap1 = CONCEPTOS("30").Total / TRABAJADOR.SueldoDiario
                        End If

                    End If
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Same years-of-service rule as in p_20A_VacacionesProporcion: inclusive days
                    ' over 365, rounded, at least 1.
                    Anio = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Anio = Math.Round((Anio / 365), 0)
                    Anio = Decimal.Truncate(Anio)
                    Anio = IIf(Anio <= 0, 1, Anio)
                    NominasAguinaldo = 0
                    ' The F09 case takes AGUINALDO_DIF days from the first row for the years of
                    ' service, or 0 days if that column is null or the table has no row.
                    pSDSD = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Anio)
                    If Not pSDSD Is Nothing AndAlso pSDSD.Rows.Count > 0 Then
                        drSDSD = pSDSD.Rows(0)
                        NominasAguinaldo = IIf(Not IsDBNull(drSDSD("AGUINALDO_DIF")), drSDSD("AGUINALDO_DIF"), 0)
                    End If
                    CONCEPTOS("30").Cap1 = NominasAguinaldo
                    CONCEPTOS("30").Total = NominasAguinaldo * TRABAJADOR.SueldoDiario
                End If
            End If
            ' The exempt limit is 30 times the GetSalarioMinimo_ value, less what EX30 already
            ' accumulated this year, and never below 0. Example: 250 gives 7500, and with 2000
            ' already exempt the limit is 5500. A Total of 6000 then yields EX30 5500, Gravado 500
            ' and PGR2 plus 500.
            SalarioMinimo30 = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
            SalarioMinimo30 = SalarioMinimo30 - mANUALES("EX30").AcumuladoAnual
            SalarioMinimo30 = IIf(SalarioMinimo30 < 0.0, 0.0, SalarioMinimo30)
            If CONCEPTOS("30").Total > SalarioMinimo30 Then
                ' A used-up limit still records 0.01 as exempt rather than 0.
                CONCEPTOS("EX30").Total = IIf(SalarioMinimo30 <= 0.0, 0.01, SalarioMinimo30)
                CONCEPTOS("PGR2").Total += (CONCEPTOS("30").Total - CONCEPTOS("EX30").Total)
                CONCEPTOS("30").Exento = IIf(SalarioMinimo30 <= 0.0, 0.01, SalarioMinimo30)
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento

            Else
                ' Within the limit the whole Total is exempt, and PGR2 grows by 0.
                CONCEPTOS("EX30").Total = CONCEPTOS("30").Total
                CONCEPTOS("PGR2").Total += (CONCEPTOS("30").Total - CONCEPTOS("EX30").Total)
                CONCEPTOS("30").Exento = CONCEPTOS("30").Total
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 32 but leaves Exento and Gravado to c_EXENTOS_INDEMNIZACION_, which runs
    ''' afterwards. With key F05 the Capturado flag is ignored and the finiquito fields are priced
    ''' with CONCEPTO.Cap3 as the daily rate instead of SueldoDiario. With other keys a captured
    ''' concept takes Cap1 as days or Cap2 or Cap3 as amounts; otherwise the first non-zero of
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias decides.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            CONCEPTO = mCONCEPTOS("32")
            If CONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' The first non-zero field wins. For example, IndemnizacionMeses 3 at SueldoDiario
                ' 400 gives Cap1 90 days and Total 36000. When all four fields are 0 the concept
                ' keeps the values it already had.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    CONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    CONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    CONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            Else
                ' In the F05 case Cap3 acts as the daily rate, so AntiguedadMonto 30000 with Cap3
                ' 500 gives Cap1 60 days.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / CONCEPTO.Cap3
                    CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    CONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * CONCEPTO.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    CONCEPTO.Total = mFINIQUITO.IndeminizacionDias * CONCEPTO.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    CONCEPTO.Total = mFINIQUITO.AntiguedadDias * CONCEPTO.Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 32A and always adds its Total to PGR3. Exento is set to 0 here, and
    ''' c_EXENTOS_INDEMNIZACION_ later replaces it with the exempt share of the combined limit.
    ''' GetSalarioMinimo_ is called up front, so a failure there skips the concept.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim SalarioMinimo As Double, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS("32A").Capturado Then
                ' Captured Cap1 and Cap2 are both taken as amounts.
                If mCONCEPTOS("32A").Cap1 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                    mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                Else
                    mCONCEPTOS("32A").Total = 0
                End If
            Else
                ' AntiguedadDias/365 times Antiguedad*365 equals AntiguedadDias times Antiguedad.
                ' For example, 20 and 3.5 give 70 days and, at SueldoDiario 400, a Total of 28000.
                mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
            End If
            CONCEPTOS("PGR3").Total += CONCEPTOS("32A").Total
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 32B is priced only when captured; otherwise Total keeps its current value. Either
    ''' way that Total is added to PGR2 and marked fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If

            End If
            CONCEPTOS("PGR2").Total += CONCEPTOS("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices concept 33 with the daily base capped at twice the GetSalarioMinimo_ value, and
    ''' leaves the exempt split to c_EXENTOS_INDEMNIZACION_. A captured Cap1 is a day count at that
    ''' capped base, and a captured Cap2 is an amount.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim SalarioMinimo As Double
        Try
            SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > (SalarioMinimo * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (SalarioMinimo * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                ' Example: GetSalarioMinimo_ 250 and SueldoDiario 600 cap the base at 500, and
                ' PrimaAntiguedad 12 with Antiguedad 3.5 give 500*12*3.5 = 21000. Cap1 records
                ' PrimaAntiguedad itself, not multiplied by Antiguedad.
                If mTRABAJADOR.SueldoDiario > (SalarioMinimo * 2) Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = SalarioMinimo * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays out concept 44 as fully exempt and assigns EX44. p_44A_LiquidacionFondoAhorroEmpresa
    ''' then adds to EX44, so this method must run first. When not captured, the total is the
    ''' balance under saldo 54 plus concept 42's Total.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44")
        Try
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
                CONCEPTO.Exento = CONCEPTO.Total
                mCONCEPTOS("EX44").Total = CONCEPTO.Exento
            Else
                ' When the 54 balance is missing, Total and Exento keep their current values, and
                ' concept 42's Total is still added to them.
                If Not mSALDOS("54") Is Nothing Then
                    CONCEPTO.Total = mSALDOS("54").Saldo
                    CONCEPTO.Exento = mSALDOS("54").Saldo
                End If
                CONCEPTO.Total += mCONCEPTOS("42").Total
                CONCEPTO.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = CONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rules as concept 44, for concept 44A and saldo 54A. Here EX44 is added to rather than
    ''' assigned, so it ends as the sum of both payouts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44A")
        Try
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
                ' On the captured path Exento grows by the captured amount instead of being set to
                ' it.
                CONCEPTO.Exento += CONCEPTO.Total
                mCONCEPTOS("EX44").Total += CONCEPTO.Exento
            Else
                If Not mSALDOS("54A") Is Nothing Then
                    CONCEPTO.Total = mSALDOS("54A").Saldo
                    CONCEPTO.Exento = mSALDOS("54A").Saldo
                End If
                CONCEPTO.Total += mCONCEPTOS("42").Total
                CONCEPTO.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total += CONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prices concept 45 as SueldoDiario times a day count times a parameter factor chosen by
    ''' worker type. The day count is the sum of GetTrabajadorVigenteMesAnterior and
    ''' GetTrabajadorVigenteMesActual for the period's year and month. The result is capped at 30
    ''' times the GetSalarioMinimo_ value, rounded to a whole number, and then rounded to whole
    ''' units.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, PERIODO As CLS_PERIODO = mPERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim SDCRelacionado As Double
        Dim SalarioMinimo As Double, FACTOR As Double
        Dim TopeExento As Double, Exento As Double
        Dim total As Double
        Try
            SDCRelacionado = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            SDCRelacionado = SDCRelacionado + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            ' Assigning the summed Double to an Integer rounds it, and that whole number is the
            ' day count used below.
            Dim DIASTRAB As Integer = SDCRelacionado
            SalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO)
            TopeExento = SalarioMinimo * 30
            TopeExento = Math.Round(TopeExento, 0)

            total = 0.0
            CONCEPTOS("45").Total = 0.0
            ' A captured Cap1 is the amount, still subject to the cap and rounding below.
            If CONCEPTOS("45").Capturado Then
                total = CONCEPTOS("45").Cap1
            Else
                ' With 0 related days and no capture, total stays 0 and concept 45 ends at 0 with
                ' no exempt part.
                If SDCRelacionado <> 0 Then
                    ' Only the first letter of TipoTrabajador matters: "S" selects
                    ' ValesDespensaSp, and any other letter selects ValesDespensaCp.
                    If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        FACTOR = gPARAMS02.ValesDespensaSp
                        total = TRABAJADOR.SueldoDiario * DIASTRAB * FACTOR
                    Else
                        FACTOR = gPARAMS02.ValesDespensaCp
                        total = TRABAJADOR.SueldoDiario * DIASTRAB * FACTOR
                    End If
                End If
            End If

            If total <> 0 Then
                If total > TopeExento Then total = TopeExento
                ' Only a fraction strictly above 0.5 rounds up: 1234.51 becomes 1235, but 1234.5
                ' becomes 1234.
                If total - Decimal.Truncate(total) > 0.5 Then
                    total = Decimal.Truncate(total) + 1
                Else
                    total = Decimal.Truncate(total)
                End If
                CONCEPTOS("45").Total = total
                ' For a positive total, capping at the whole-number TopeExento before rounding
                ' keeps total at or below it. Exento therefore equals Total, EX49 and EXEN get the
                ' full amount, and PGR1 and Gravado grow by 0.
                Exento = IIf(CONCEPTOS("45").Total <= TopeExento, CONCEPTOS("45").Total, TopeExento)
                CONCEPTOS("EX49").Total = Exento
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX49").Total
                CONCEPTOS("PGR1").Total += (CONCEPTOS("45").Total - CONCEPTOS("EX49").Total)
                CONCEPTOS("45").Exento = Exento
                CONCEPTOS("45").Gravado = CONCEPTOS("45").Total - CONCEPTOS("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Y takes captured Cap1, Cap2 or Cap3 as an amount, or else the balance under saldo
    ''' 64. A missing balance leaves Total as it was. No exempt or taxable split or PGR accumulation
    ''' is done here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Y")
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                If Not mSALDOS("64") Is Nothing Then
                    CONCEPTO.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 49Z is set only from captured values; an uncaptured 49Z keeps its current Total.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Z")
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Monthly tax step, chosen in ProcesarCalculoFiniquito when ISPTProyectaPeriodo is 3. The base
    ''' is PGR1 plus the PGR1 already accumulated this month. Tax comes from table 113 less the IMP1
    ''' accumulated this month, and credit is table 115's CuotaFija less the CRED accumulated this
    ''' month. The difference goes to concept 51 when positive; otherwise 51 and 51A both end at 0.
    ''' Captured values override each piece.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim PERIODO As CLS_PERIODO = mPERIODO, ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim PERCEPGRAVADA As Double, ISR As Double, CREDITO As Double, CAUSADOISR As Double

        Dim TOTALISPT As Double, TOTALSUBSIDIO As Double, LimiteInferior As Double, CUOTAFIJA As Double, EXCEDETE As Double
        Dim TPSDCorto As Integer, T113 As CLS_TABLAS_IMPUESTOS, T114 As CLS_TABLAS_IMPUESTOS, T115 As CLS_TABLAS_IMPUESTOS
        Try

            TPSDCorto = (PERIODO.SecuenciasMes - PERIODO.SecuenciaActual) + 1
            If TPSDCorto <= 0 Then TPSDCorto = 1
            ' A captured PGR1 replaces both the period amount and the monthly accumulation as the
            ' tax base.
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1 : PERCEPGRAVADA = CONCEPTOS("PGR1").Total
            Else
                PERCEPGRAVADA = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual
            End If
            T113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCEPGRAVADA)
            T114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCEPGRAVADA)
            T115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCEPGRAVADA)
            If CONCEPTOS("IMP1").Capturado Then
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
            Else
                LimiteInferior = T113.LimiteInferior
                CUOTAFIJA = T113.CuotaFija
                EXCEDETE = T113.Excedente / 100.0
                ' Example: base 10000, LimiteInferior 8000, Excedente 20 and CuotaFija 600 give
                ' 2000*0.20 + 600 = 1000. With 300 of IMP1 already accumulated this month, IMP1 is
                ' 700.
                TOTALISPT = ((PERCEPGRAVADA - LimiteInferior) * EXCEDETE) + CUOTAFIJA
                CONCEPTOS("IMP1").Total = TOTALISPT - ANUALES("IMP1").AcumuladoMensual
            End If

            If CONCEPTOS("CRED").Capturado Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            Else
                TOTALSUBSIDIO = T115.CuotaFija
                CONCEPTOS("CRED").Total = (TOTALSUBSIDIO - ANUALES("CRED").AcumuladoMensual)
            End If

            CAUSADOISR = (CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total)
            CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total
            CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total
            ' With IMP1 700 and CRED 0, concept 51 becomes 700 and 51A becomes 0. A difference of
            ' 0 or below ends with both at 0 once the next line has run.
            If CAUSADOISR > 0.0 Then CONCEPTOS("51").Total = CAUSADOISR : CONCEPTOS("51A").Total = 0.0 Else CONCEPTOS("51").Total = 0.0 : CONCEPTOS("51A").Total = CAUSADOISR
            If CONCEPTOS("51A").Total <> 0.0 Then CONCEPTOS("51").Total = 0.0 : CONCEPTOS("51A").Total = 0.0
            ' A captured 51 or 51A replaces the computed value and zeroes the other. If both are
            ' captured, 51A is applied last, so 51 ends at 0.
            If CONCEPTOS("51").Capturado Then
                CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                CONCEPTOS("51A").Total = 0.0
            End If

            If CONCEPTOS("51A").Capturado Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                CONCEPTOS("51").Total = 0.0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '*****************************************************************************************
    '*       CONCEPTOS DE DESCUENTOS Y DEDUCCIONES DEL FINIQUITO
    '*****************************************************************************************
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Deduction 53 mirrors concept 45's Total unless captured, so p_45_ValesDespensa_FIN must
        ' run first.
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If CONCEPTOS("53").Capturado Then
                CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
            Else
                CONCEPTOS("53").Total = CONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 54B takes captured Cap1, Cap2 or Cap3 as an amount. Otherwise it is saldo 54 plus
    ''' saldo 54A (0 when missing) plus twice concept 42's Total, less what 54B accumulated this
    ''' year: 5000 + 5000 + 2*200 - 1000 = 9400. When the 54 balance is missing, Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim CONCEPTO As CLS_CONCEPTO
        Dim Adiciona As Double
        Try
            Adiciona = mANUALES("54B").AcumuladoAnual
            CONCEPTO = mCONCEPTOS("54B")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                If Not mSALDOS("54") Is Nothing Then
                    CONCEPTO.Total = mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo) + (CONCEPTOS("42").Total * 2) - Adiciona
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, PERIODO As CLS_PERIODO = mPERIODO
        Try
            'para finiquitos solo se captura 
            If CONCEPTOS("99").Capturado Then
                ' An uncaptured 99 keeps whatever Total it already had.
                CONCEPTOS("99").Total = CONCEPTOS("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the DVIG day count. A non-zero Cap1 or a captured DVIG wins outright. Otherwise it is
    ''' DiasTrabajados minus DVAC, except that with PagoConfianza on, in an IsMesFin period and a
    ''' type other than "SA", a period of 15 or more days with more than 15 worked days becomes 15
    ''' minus DVAC. Example: 16 worked days and DVAC 2 give 13; 10 worked days give 8.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrab As Integer = 0
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DVIG").Cap1 <> 0 Or CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    ' The type test compares the whole trimmed value with "SA", not only its first
                    ' letter as p_45_ValesDespensa_FIN does.
                    If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS("DVIG").Total = 15 - CONCEPTOS("DVAC").Total
                        Else
                            CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        End If
                    Else
                        CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                    End If
                Else
                    CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                End If
            End If
            ' A DVAC larger than the worked days would leave a negative count, so it is clamped to
            ' 0.
            If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE dated from the period's
    ''' FechaCorteInicial to its FechaCorteFinal. It stores the count in DAUS and subtracts it from
    ''' DVIG, so DVIG must already be set. With no absence table the count is 0, and DVIG never goes
    ''' below 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Anio As Integer
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dtAusentismos As DataTable
        Dim FechaFinal As Date, FechaInicial As Date
        Dim Ausentismos As Integer, Mes As Integer
        Dim PERIODO As CLS_PERIODO
        Dim RowsAusentismo() As DataRow
        Dim sSQL As String
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            Mes = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
            Anio = CInt(PERIODO.FechaCorteFinal.Year.ToString)
            If Mes <= 0 Then
                Mes = 12
                Anio = Anio - 1
            End If
            FechaInicial = CDate("23/" & CStr(Mes) & "/" & CStr(Anio))
            FechaFinal = CDate("22/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString)
            dtAusentismos = TRABAJADOR.GetAusentismos
            If Not dtAusentismos Is Nothing Then
                sSQL = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                RowsAusentismo = dtAusentismos.Select(sSQL)
                Ausentismos = RowsAusentismo.Length
            End If
            CONCEPTOS("DAUS").Total = 0
            CONCEPTOS("DAUS").Total = Ausentismos
            CONCEPTOS("DVIG").Total -= CONCEPTOS("DAUS").Total
            If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net TOTA = PERC - DEDU to whole units. The leftover goes into REDO and is added
    ''' to DEDU, so PERC - DEDU still equals the rounded TOTA. Example: 12345.67 gives 12346 and
    ''' REDO -0.33. Math.Round sends halves to the even number, so 12344.5 gives 12344.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Redondeo As Double, Neto As Double
        Try
            CONCEPTOS = mCONCEPTOS
            CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            Neto = Math.Round(CONCEPTOS("TOTA").Total, 0)
            Redondeo = CONCEPTOS("TOTA").Total - Neto
            Redondeo = Math.Round(Redondeo, 2)
            CONCEPTOS("REDO").Total = Redondeo
            CONCEPTOS("TOTA").Total = Neto
            CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits one exempt limit, 90 times the GetSalarioMinimo_ value times the rounded years of
    ''' service, across concepts 32, 32A and 33 in that order. It sets each one's Exento and Gravado
    ''' and puts their exempt sum in EX32, so it must run after all three are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Monto33 As Double, Monto32A As Double, Monto32 As Double, Exento33 As Double, Exento32A As Double, Exento32 As Double
        Dim Anios As Integer
        Dim SalarioMinimo As Double, TopeExento As Double, TotalIndemnizacion As Double
        Try
            ' Math.Round sends a .5 to the even number, so 3.5 years count as 4 and 2.5 as 2. Zero
            ' years give a limit of 0, and all three concepts become fully taxable.
            Anios = CInt(Math.Round(mTRABAJADOR.Antiguedad, 0))
            SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            TopeExento = SalarioMinimo * 90 * Anios
            TotalIndemnizacion = mCONCEPTOS("32").Total + mCONCEPTOS("32A").Total + mCONCEPTOS("33").Total
            Monto32 = mCONCEPTOS("32").Total
            Monto32A = mCONCEPTOS("32A").Total
            Monto33 = mCONCEPTOS("33").Total
            Exento32 = 0
            Exento32A = 0
            Exento33 = 0
            If TotalIndemnizacion > 0 Then
                If TotalIndemnizacion <= TopeExento Then
                    Exento32 = Monto32
                    Exento32A = Monto32A
                    Exento33 = Monto33
                Else
                    ' Each concept gets what the earlier ones left. Example with a limit of 90000:
                    ' 32 at 60000 is fully exempt, 32A at 28000 fits in the remaining 30000, and
                    ' 33 at 21000 gets the last 2000, leaving 19000 of 33 taxable.
                    If Monto32 >= TopeExento Then
                        Exento32 = TopeExento
                    Else
                        Exento32 = Monto32
                        If Monto32A >= TopeExento - Exento32 Then
                            Exento32A = TopeExento - Exento32
                        Else
                            Exento32A = Monto32A
                            If Monto33 >= TopeExento - Exento32 - Exento32A Then
                                Exento33 = TopeExento - Exento32 - Exento32A
                            Else
                                Exento33 = Monto33
                            End If
                        End If
                    End If
                End If
            Else
                Exento32 = 0
                Exento32A = 0
                Exento33 = 0
            End If
            ' EX32 holds the combined exempt amount of all three concepts, not only concept 32.
            mCONCEPTOS("EX32").Total = Exento32
            mCONCEPTOS("EX32").Total += Exento32A
            mCONCEPTOS("EX32").Total += Exento33
            mCONCEPTOS("32").Exento = Exento32
            mCONCEPTOS("32A").Exento = Exento32A
            mCONCEPTOS("33").Exento = Exento33
            mCONCEPTOS("32").Gravado = mCONCEPTOS("32").Total - mCONCEPTOS("32").Exento
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            mCONCEPTOS("33").Gravado = mCONCEPTOS("33").Total - mCONCEPTOS("33").Exento
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full calculation over one shared concept collection in a fixed order. Day counters
    ''' come first, then perceptions, the indemnity exemptions, fund and savings payouts, totals,
    ''' the tax step chosen by ISPTProyectaPeriodo, deductions, provisions and final totals. The
    ''' methods in this file catch their own exceptions, so a failure in one of them does not stop
    ''' the sequence. An exception that reaches this level skips every step after it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            With Me
                .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Runs before the tax step, so the taxable parts it adds to PGR1 count in the tax
                ' base.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Must come before the concept 21 step, because it can mark concept 21 captured
                ' and give it its day count.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The taxable part of concept 30 is added to PGR2, not to PGR1.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Runs after concepts 32, 32A and 33 are priced and replaces the Exento that
                ' p_32A_INDEMNIZACION_20_DIAS_AÑO_ set to 0.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Concept 42 must be priced before the 44 and 44A payouts, which add its Total.
                ' Concept 44 must run before 44A, because it assigns EX44 and 44A adds to it.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' Only the values 1, 2 and 3 run a tax method; any other value leaves concept 51
                ' untouched.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Reads concept 45's Total, which p_45_ValesDespensa_FIN set earlier in this
                ' sequence.
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Perceptions are totalled a second time here, after the deductions and provisions
                ' have run.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
