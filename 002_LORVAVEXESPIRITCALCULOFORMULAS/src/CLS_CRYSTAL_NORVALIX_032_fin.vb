' Calculates a worker's settlement payroll: perceptions (p_ methods), deductions (d_ methods), and
' day counts and totals (c_ methods). All of them read and write one shared
' CLS_COLLECTION_CONCEPTOS keyed by concept code. A method usually takes its captured inputs Cap1,
' Cap2 and Cap3 when Capturado is set, and otherwise derives the amount from the worker, the
' period, the settlement record, saved balances or gPARAMS02. It then writes Total and often
' Exento, Gravado, an EX-prefixed exempt companion and an addition to PGR1.
' ProcesarCalculoFiniquito runs the steps in a fixed order because later steps read totals written
' by earlier ones, and each method shows its own errors in a message box so the sequence
' continues.
Imports System.Windows.Forms

''' <summary>
''' Settlement variant of the base calculator. ProcesarCalculoFiniquito mixes the _FIN methods
''' declared here with members it inherits, and the Overridable ones can be replaced again in a
''' further subclass.
''' </summary>
Public Class CLS_CRYSTAL_NORVALIX_032_fin : Inherits CLS_CRYSTAL_NORVALIX_032
    Dim OPERACION As String

#Region "PERCEPCIONES"

    ''' <summary>
    ''' PROCESO  1
    ''' PERCEPCIONES --> 700
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        ' Concepts 10, 17 and 18 share one exempt ceiling. Concept 10 exempts up to half its total
        ' within LimSueldo, and each later concept can only exempt what the earlier EX totals
        ' leave of that ceiling. Taxable parts are added to PGR1, while fully exempt cases add
        ' nothing. Cap1 is a quantity and Cap2 a direct amount.
        Try
            ' I N I C I A L I Z A
            With mCONCEPTOS
                ' Reset first so a recalculation starts from zero. EX10 must be cleared because
                ' concepts 17 and 18 subtract it from their own ceiling.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
            End With
            ' Calcula el Total del Concepto 
            Dim valor As CLS_CONCEPTO
            Dim UMA As Double
            Dim LimSueldo As Double
            Dim HrsExtDobles As Integer
            With mCONCEPTOS
                Dim tipoHrsExt As Integer
                ' Concept 10's hour count picks the ceiling multiplier for all three concepts:
                ' under 9 gives 1, and 9 or more gives 2. Example: with an exempt base of 100, 6
                ' hours give a ceiling of 500 and 12 hours give 1000.
                tipoHrsExt = IIf(.Item("10").Cap1 < 9, 1, 2)
                ' H O R A S   E X T R A S   D O B L E S
                If .Item("10").Capturado = True Then
                    ' Hours are paid at SueldoDiario / 8 per hour, doubled. A SueldoDiario of 400
                    ' and a Cap1 of 6 give 50 × 2 × 6 = 600. When only Cap2 is filled, it is the
                    ' amount itself. When both or neither are filled, Total stays at the zero set
                    ' above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then mCONCEPTOS("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * mCONCEPTOS.Item("10").Cap1
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then mCONCEPTOS("10").Total = mCONCEPTOS.Item("10").Cap2
                    ' The exempt base is the daily UMA when the concept is flagged Exento_UMA, and
                    ' the minimum wage otherwise.
                    UMA = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    LimSueldo = UMA * 5 * tipoHrsExt
                    ' A worker earning at or below the minimum wage gets the whole amount exempt,
                    ' so Gravado ends at zero and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS("EX10").Total = mCONCEPTOS.Item("10").Total
                        mCONCEPTOS.Item("10").Exento = mCONCEPTOS.Item("10").Total
                        mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                    Else
                        ' Half the amount is exempt while that half fits under the ceiling.
                        ' Example: a total of 600 with a ceiling of 500 has a half of 300 that
                        ' fits, so EX10 and Exento are 300, and the other 300 goes to Gravado and
                        ' PGR1.
                        If mCONCEPTOS.Item("10").Total / 2 <= LimSueldo Then
                            mCONCEPTOS("EX10").Total = mCONCEPTOS.Item("10").Total / 2
                            valor = .Item("PGR1")
                            valor.Total += mCONCEPTOS.Item("10").Total / 2
                            mCONCEPTOS.Item("10").Exento = mCONCEPTOS.Item("10").Total / 2
                            mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                        Else
                            ' Above the ceiling only LimSueldo is exempt and the rest is taxable.
                            ' A total of 1200 with a ceiling of 500 gives 500 exempt and 700
                            ' taxed.
                            mCONCEPTOS("EX10").Total = LimSueldo
                            valor = .Item("PGR1")
                            valor.Total += mCONCEPTOS.Item("10").Total - LimSueldo
                            mCONCEPTOS.Item("10").Exento = LimSueldo
                            mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                        End If
                    End If
                End If
                ' -------------------------------------------------------------------- --------------------------------------------------------------------'
                ' H O R A S   T R I P L E S
                If .Item("11").Capturado = True Then
                    ' Triple hours are paid at three times the hourly rate SueldoDiario / 8 and
                    ' are entirely taxable, so the full amount goes to PGR1. There is no Cap2
                    ' alternative for this concept.
                    mCONCEPTOS("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * mCONCEPTOS.Item("11").Cap1
                    valor = .Item("PGR1")
                    valor.Total += mCONCEPTOS.Item("11").Total
                    mCONCEPTOS.Item("11").Exento = 0
                    mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento
                End If
                ' PRIMA DOMINICAL     PRIMA DOMINICAL     PRIMA DOMINICAL     PRIMA DOMINICAL     PRIMA DOMINICAL
                ' H O R A S   S E M A N A L    
                If .Item("17").Capturado = True Then
                    ' Unlike concept 10, the Cap1 quantity is multiplied by the whole SueldoDiario
                    ' rather than an hourly rate. A Cap1 of 2 with a SueldoDiario of 400 gives 2 ×
                    ' 400 × 2 = 1600.
                    If mCONCEPTOS.Item("17").Cap1 <> 0 And mCONCEPTOS.Item("17").Cap2 = 0 Then .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * mCONCEPTOS.Item("17").Cap1
                    If mCONCEPTOS.Item("17").Cap1 = 0 And mCONCEPTOS.Item("17").Cap2 <> 0 Then .Item("17").Total = mCONCEPTOS.Item("17").Cap2
                    UMA = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The ceiling is recomputed with this concept's own exempt base, but it still
                    ' uses the multiplier taken from concept 10's hours.
                    LimSueldo = UMA * 5 * tipoHrsExt
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS("EX17").Total = mCONCEPTOS.Item("17").Total
                        mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total
                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                    Else
                        ' The ceiling is shared, so concept 10's exempt amount counts against it.
                        ' Example: a ceiling of 500, an EX10 of 300 and a total of 600 give 300 +
                        ' 300 = 600, which is over 500. The else branch then exempts only 200 and
                        ' taxes 400.
                        If mCONCEPTOS.Item("17").Total / 2 + mCONCEPTOS("EX10").Total <= LimSueldo Then
                            mCONCEPTOS("EX17").Total = mCONCEPTOS.Item("17").Total / 2
                            valor = .Item("PGR1")
                            valor.Total += mCONCEPTOS.Item("17").Total / 2
                            mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                            mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                        Else
                            ' The exempt part is whatever is left of the ceiling after EX10. The
                            ' taxable remainder, Total − EX17, goes to PGR1.
                            mCONCEPTOS("EX17").Total = LimSueldo - mCONCEPTOS("EX10").Total
                            valor = .Item("PGR1")
                            valor.Total += mCONCEPTOS.Item("17").Total - mCONCEPTOS("EX17").Total
                            mCONCEPTOS.Item("17").Exento = LimSueldo - mCONCEPTOS("EX10").Total
                            mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                        End If
                    End If
                End If
                ' H O R A S   D O B L E S   S U E L D O 
                If .Item("18").Capturado = True Then
                    ' Same day-based rule as concept 17: Cap1 days times twice SueldoDiario, or
                    ' Cap2 as a direct amount.
                    If mCONCEPTOS.Item("18").Cap1 <> 0 And mCONCEPTOS.Item("18").Cap2 = 0 Then .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * mCONCEPTOS.Item("18").Cap1
                    If mCONCEPTOS.Item("18").Cap1 = 0 And mCONCEPTOS.Item("18").Cap2 <> 0 Then .Item("18").Total = mCONCEPTOS.Item("18").Cap2
                    UMA = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    LimSueldo = UMA * 5 * tipoHrsExt
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then                           'ESTO ESTA BIEN 
                        mCONCEPTOS("EX18").Total = mCONCEPTOS.Item("18").Total
                        mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total
                        mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                    Else
                        ' Both earlier exempt amounts, EX10 and EX17, are charged against the same
                        ' ceiling before this half is allowed. Example: a ceiling of 1000, an EX10
                        ' of 300, an EX17 of 200 and a total of 800 give 400 + 500 = 900, which
                        ' fits, so 400 is exempt.
                        If mCONCEPTOS.Item("18").Total / 2 + mCONCEPTOS("EX10").Total + mCONCEPTOS("EX17").Total <= LimSueldo Then
                            mCONCEPTOS("EX18").Total = mCONCEPTOS.Item("18").Total / 2
                            valor = .Item("PGR1")
                            valor.Total += mCONCEPTOS.Item("18").Total / 2
                            mCONCEPTOS.Item("18").Exento = mCONCEPTOS.Item("18").Total / 2
                            mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                        Else
                            ' Only the remainder of the ceiling after EX10 and EX17 is exempt. A
                            ' ceiling of 1000, an EX10 of 600, an EX17 of 300 and a total of 800
                            ' leave 100 exempt and 700 taxed.
                            mCONCEPTOS("EX18").Total = LimSueldo - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                            valor = .Item("PGR1")
                            valor.Total += mCONCEPTOS.Item("18").Total - mCONCEPTOS("EX18").Total
                            mCONCEPTOS.Item("18").Exento = LimSueldo - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                            mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' On error the message names the routine and the function returns its default 0.
            ' Totals already written stay as they are.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PROCESO  19
    ''' PERCEPCIONES --> 760
    ''' </summary>
    ''' <param name="mTRABAJADOR">TRABAJADOR INFO BASICA</param>
    ''' <param name="mPERIODO">PERIODO ACTIVO</param>
    ''' <param name="mCONCEPTOS">CONCEPTOS</param>
    ''' <returns></returns>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        ' Cap2 is used first as a day count entered by hand. Cap1 only pays when the worker is not
        ' excluded by type, department, position or a Sunday rest day. The amount is days ×
        ' SueldoDiario × gPARAMS02.PrimaDominical, with an exempt ceiling of one exempt base (UMA
        ' or minimum wage) per day.
        Try
            Dim SueldoDiario As Double
            Dim UMA As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim valor As CLS_CONCEPTO
                        ' Runs when anything was entered for concept 19 or it is flagged as
                        ' captured. Otherwise concept 19 and EX19 are left untouched.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                            ' H O R A S   D E F I N I D A S 
                            If .Item("19").Cap2 <> 0 Then
                                ' Example: a Cap2 of 2, a SueldoDiario of 400 and a PrimaDominical
                                ' factor of 0.25 give 2 × 400 × 0.25 = 200. This Cap2 path skips
                                ' the exclusion checks that the Cap1 path makes.
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                UMA = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The exempt ceiling is one exempt base per day entered. With a
                                ' base of 80 and 2 days the ceiling is 160, so a total of 200
                                ' leaves 160 exempt and adds 40 to PGR1. At or under the ceiling,
                                ' everything is exempt.
                                If .Item("19").Total > UMA * .Item("19").Cap2 Then
                                    .Item("EX19").Total = UMA * .Item("19").Cap2
                                    valor = .Item("PGR1")
                                    valor.Total += .Item("19").Total - UMA * .Item("19").Cap2
                                    .Item("19").Exento = UMA * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                                ' D I A S
                            ElseIf .Item("19").Cap1 <> 0 Then
                                ' CUANDO EL TRABAJOR NO PUEDEN TENER PRIMA DOMINICAL QUE SON OFICIOS O DEPARTAMENTOS
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Try
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Try
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Try
                                End If
                                ' CUANDO EL DOMINGO ES DESCANSO
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Try
                                End If
                                ' Same formula and ceiling as the Cap2 branch, using Cap1 as the
                                ' number of days.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                UMA = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > UMA * .Item("19").Cap1 Then
                                    .Item("EX19").Total = UMA * .Item("19").Cap1
                                    valor = .Item("PGR1")
                                    valor.Total += .Item("19").Total - UMA * .Item("19").Cap1
                                    .Item("19").Exento = UMA * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PERCEPCIONES --> 801
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer
        ' Captured input is paid as given and is taxed. Otherwise, settlement key F09 looks up a
        ' day count from a factor table by whole years of service, and every other key accrues
        ' PrestacionVacaciones days per 365 since the last anniversary. Afterwards the day count
        ' is copied into DVAC. When concept 21 was not captured, the count also goes into 21's
        ' Cap1 with Capturado set, which steers p_21_PRIMA_VACACIONAL_FIN_ to its captured path.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Saldos As Double
                    Dim valor As CLS_CONCEPTO
                    Dim DiasACobrar As Integer
                    ' When captured, Cap1 is a day count priced at SueldoDiario, and otherwise
                    ' Cap2 is the amount. Either way the concept is fully taxable and added to
                    ' PGR1.
                    If .Item("20A").Capturado = True Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        valor = .Item("PGR1")
                        valor.Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            Dim dprima_vacacional As Double
                            Dim Saldo As Double
                            Dim saldoExistente As Double
                            Dim FechaUltimoAniversario As Date
                            Dim Antiguedad As Integer
                            Dim TotalDiasVacaciones As Double
                            Dim TotalPesosVacaciones As Double
                            Dim Prima_Vacacional As Double
                            Dim cnt As Integer
                            ' Concept 21's captured days and flag are cleared so the block after
                            ' the branches can refill them with the days computed below.
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            saldoExistente = 0
                            ' The anniversary comes from fnUltimoAniversario applied to the hire
                            ' date. If the termination date falls before it, the anniversary is
                            ' stepped back one year.
                            FechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            If mFINIQUITO.FechaBaja < FechaUltimoAniversario Then
                                FechaUltimoAniversario = DateAdd(DateInterval.Year, -1, FechaUltimoAniversario)
                            End If
                            ' Inclusive day count from the anniversary to termination. Example:
                            ' 146 days with a PrestacionVacaciones of 12 give 12 / 365 × 146 = 4.8
                            ' days, and a SueldoDiario of 400 turns that into a total of 1920.
                            Antiguedad = DateDiff(DateInterval.Day, FechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1
                            dprima_vacacional = mTRABAJADOR.PrestacionVacaciones / 365
                            TotalDiasVacaciones = saldoExistente
                            TotalDiasVacaciones += (dprima_vacacional * Antiguedad)
                            TotalPesosVacaciones = (TotalDiasVacaciones * (mTRABAJADOR.SueldoDiario))
                            Prima_Vacacional = ((TotalPesosVacaciones + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100))
                            ' Cap1 keeps the computed days, which later feed DVAC and concept 21.
                            .Item("20A").Cap1 = TotalDiasVacaciones
                            .Item("20A").Total = TotalPesosVacaciones
                            valor = .Item("PGR1")
                            valor.Total += TotalPesosVacaciones
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            Dim Antiguedad As Integer
                            Dim TotalDiasVacaciones As Double
                            Dim cnt As Integer
                            Dim dt As DataTable
                            Dim dr As DataRow
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            Antiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            ' Integer division by 365 gives whole years, raised to 1 when the
                            ' result is 0 or less. 800 days give 2, and 200 days give 0, which
                            ' then becomes 1.
                            Antiguedad = Antiguedad \ 365
                            Antiguedad = IIf(Antiguedad <= 0, 1, Antiguedad)
                            TotalDiasVacaciones = 0
                            dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Antiguedad)
                            If dt IsNot Nothing Then
                                ' Only the first row of the result is read. A DBNull
                                ' VACACIONES_DIF counts as 0 days.
                                dr = dt.Rows(0)
                                TotalDiasVacaciones = IIf(Not IsDBNull(dr("VACACIONES_DIF")), dr("VACACIONES_DIF"), 0)
                            End If
                            .Item("20A").Cap1 = TotalDiasVacaciones
                            .Item("20A").Total = TotalDiasVacaciones * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If
                    End If
                    ' DIAS DE VACACIONES
                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                    ' Concept 21 is filled only when it has no Cap3 and is not flagged as
                    ' captured. Both non-captured paths above have just cleared Cap1 and the flag,
                    ' so on those paths only a non-zero Cap3 prevents the copy.
                    If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                            mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS.Item("21").Capturado = True
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Pays the pending vacation balance at SueldoDiario as fully taxable, without adding to
        ' PGR1. The balance comes from Cap1 when captured, or from the worker's row in
        ' MOD_TABLAS.gdtVACACIONESSALDOS when the settlement's PagaVac is SI. In every other case
        ' it is 0.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mFINIQUITO
                            ' V A C A C I O N E S     D A T A T A B L E 
                            Dim Saldo As Integer = 0
                            Dim Prestacion As Integer = 0
                            Dim Duracion As Integer = 0
                            Dim dr() As DataRow
                            ' A captured balance keeps Prestacion and Duracion at 0, and those
                            ' zeros are written back to Cap2 and Cap3 below.
                            If mCONCEPTOS.Item("20B").Capturado = True Then
                                Saldo = mCONCEPTOS.Item("20B").Cap1
                            Else
                                ' Inside With mFINIQUITO, PagaVac and ClaveTrabajador are read
                                ' from the settlement record, not from the worker.
                                If .PagaVac = "SI" Then
                                    ' Single quotes in the key are doubled so the DataTable.Select
                                    ' filter stays a valid string literal. Only the first matching
                                    ' row is used.
                                    dr = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(.ClaveTrabajador, "'", "''") & "'")
                                    If dr.Length > 0 Then
                                        Saldo = dr(0)("SALDO")
                                        Prestacion = dr(0)("PRESTACION")
                                        Duracion = dr(0)("DURACION")
                                        mCONCEPTOS.Item("20B").Cap1 = Saldo
                                        mCONCEPTOS.Item("20B").Cap2 = Prestacion
                                        mCONCEPTOS.Item("20B").Cap3 = Duracion
                                    End If
                                End If
                            End If
                            ' All three captures are written back unconditionally, so they record
                            ' what was used. With no captured value, no PagaVac or no matching
                            ' row, the total becomes 0.
                            mCONCEPTOS.Item("20B").Cap1 = Saldo
                            mCONCEPTOS.Item("20B").Cap2 = Prestacion
                            mCONCEPTOS.Item("20B").Cap3 = Duracion
                            mCONCEPTOS.Item("20B").Total = Saldo * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS.Item("20B").Exento = 0
                            mCONCEPTOS.Item("20B").Gravado = mCONCEPTOS.Item("20B").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    '''  PRIMA VACACIONAL 
    '''  PERCEPCIONES --> 801 802 803)
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        ' Chooses between the captured and proportional prima vacacional routines.
        ' p_20A_VacacionesProporcion flags concept 21 as captured when it copies its computed days
        ' there, so in that case the captured routine runs. The proportional routine runs only
        ' when 21 is neither flagged nor has a Cap3.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If mCONCEPTOS.Item("21").Capturado = True Or mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' AGUINALDO PROPORCIONAL 805 DEDUCCIONES
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <returns></returns>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer
        ' Captured Cap1 or Cap2 is the amount. F09 uses a factor table by years of service, and
        ' other keys prorate PrestacionAguinaldo over the days from the start of the year (or the
        ' hire date) to termination, less unpaid absences. The exempt part is then limited to 30
        ' exempt-base days minus the EX30 already accumulated this year. Nothing is added to PGR1
        ' here.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim Antiguedad As Integer
                        Dim Antiguedad_Real As Integer
                        Dim Prima_Aguinaldo As Double
                        Dim AguinaldoProporcional As Double
                        Dim fecha_año_inicio As Date
                        ' Here Cap1 is an amount, not a day count as in most other concepts. Cap1
                        ' wins over Cap2, and both zero give 0.
                        If .Item("30").Capturado = True Then
                            If (.Item("30").Cap1 <> 0) Then
                                .Item("30").Total = .Item("30").Cap1
                            ElseIf (.Item("30").Cap2 <> 0) Then
                                .Item("30").Total = .Item("30").Cap2
                            Else
                                .Item("30").Total = 0
                            End If
                        Else
                            If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                                Dim mAndex As Integer
                                Dim vAusentismos As DataTable
                                Dim vSelAusentismos() As DataRow
                                Dim vCriterio As String
                                Dim TotalDiasNoPagados As Integer = 0
                                Dim AguinaldoTotalDias As Integer
                                Dim DiasYPesosAguinaldo As Double
                                ' FECHA INCIO 
                                fecha_año_inicio = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                                If mFINIQUITO.FechaIngreso >= fecha_año_inicio Then
                                    fecha_año_inicio = mFINIQUITO.FechaIngreso
                                End If


                                ' Absence types F, P, X and S are unpaid, and each matching row
                                ' between the start date and termination counts as one day. Dates
                                ' are written as MM/dd/yyyy between # signs, the date literal form
                                ' that DataTable.Select expressions read.
                                vAusentismos = mTRABAJADOR.GetAusentismos()
                                If Not vAusentismos Is Nothing Then
                                    vCriterio = "(fecha_ausentismo>=#" & Format(fecha_año_inicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                                    vSelAusentismos = vAusentismos.Select(vCriterio)
                                    TotalDiasNoPagados = vSelAusentismos.Length
                                End If
                                ' Inclusive day span less unpaid days. Example: 1 January to 31
                                ' March is 90 days, and 5 absences leave 85. A PrestacionAguinaldo
                                ' of 15 gives 15 / 365 × 85 ≈ 3.49 days, and a SueldoDiario of 400
                                ' turns that into about 1397.26.
                                Antiguedad = DateDiff(DateInterval.Day, fecha_año_inicio, mFINIQUITO.FechaBaja) + 1
                                Antiguedad = Antiguedad - TotalDiasNoPagados
                                Prima_Aguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365
                                Antiguedad_Real = Antiguedad
                                AguinaldoProporcional = Prima_Aguinaldo * Antiguedad_Real * mTRABAJADOR.SueldoDiario
                                ' Cap1 keeps the aguinaldo days, and Total keeps the money.
                                .Item("30").Cap1 = Prima_Aguinaldo * Antiguedad_Real
                                .Item("30").Total = AguinaldoProporcional
                            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                                Dim Aguinal As Integer
                                Dim dt As DataTable
                                Dim dr As DataRow
                                Antiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                                Antiguedad = Antiguedad \ 365
                                Antiguedad = IIf(Antiguedad <= 0, 1, Antiguedad)
                                Aguinal = 0
                                dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Antiguedad)
                                If dt IsNot Nothing Then
                                    dr = dt.Rows(0)
                                    Aguinal = IIf(Not IsDBNull(dr("AGUINALDO_DIF")), dr("AGUINALDO_DIF"), 0)
                                End If
                                .Item("30").Cap1 = Aguinal
                                .Item("30").Total = Aguinal * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                        Dim Exento As Double
                        ' The annual exemption is 30 days of UMA or minimum wage, less the exempt
                        ' aguinaldo already accumulated in the year, floored at 0. Example: a base
                        ' of 100 gives 3000, and with 1000 already accumulated, 2000 remain.
                        Exento = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                        Exento = Exento - mANUALES.Item("EX30").AcumuladoAnual
                        Exento = IIf(Exento < 0, 0, Exento)
                        ' There are three cases. A total above the remaining exemption exempts
                        ' only that remainder (a total of 2500 gives 2000 exempt and 500 taxed). A
                        ' total within it is fully exempt, and with no exemption left everything
                        ' is taxable. EX30 mirrors the exempt part.
                        If .Item("30").Total > Exento And Exento > 0 Then
                            mCONCEPTOS("EX30").Total = Exento
                            .Item("30").Exento = Exento
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        ElseIf .Item("30").Total <= Exento And Exento > 0 Then
                            mCONCEPTOS("EX30").Total = mCONCEPTOS.Item("30").Total
                            .Item("30").Exento = mCONCEPTOS.Item("30").Total
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        ElseIf Exento = 0 Then
                            mCONCEPTOS("EX30").Total = 0
                            .Item("30").Exento = 0
                            .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 
    ''' INDEMNIZACIONES 806, 807 808 809 810 812 811
    ''' 
    ''' </summary>
    ''' <returns></returns>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer
        ' Captured input applies only when the settlement key is not F05: Cap1 days at
        ' SueldoDiario, else Cap2, else Cap3. Otherwise the settlement record decides, in priority
        ' order: a fixed amount, months of 30 days, indemnity days, then seniority days. With F05
        ' the daily rate is Cap3 instead of SueldoDiario. Exento and Gravado are not set here,
        ' since c_EXENTOS_INDEMNIZACION_ runs later.
        Try
            With mCONCEPTOS("32")
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Outside F05 the first non-zero settlement field wins, and Cap1 stores the
                    ' equivalent days. Example: an IndemnizacionMeses of 3 with a SueldoDiario of
                    ' 400 gives 90 days and 36000. If every field is 0, Cap1 and Total keep their
                    ' earlier values.
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A fixed amount is converted back to days for Cap1 by dividing by
                            ' SueldoDiario.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' F05 prices the same priority list with Cap3 as the daily rate, even when
                        ' concept 32 is flagged captured. An IndeminizacionDias of 45 with a Cap3
                        ' of 500 gives 22500.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' INDEMNIZACION DE 20 DIAS POR AÑO DE SERVICIOS
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Years come from Cap1 when captured (with Cap2 as the amount), or from the settlement's
        ' AntiguedadDias. When years are positive and the key is F03 or the worker's Antiguedad is
        ' 15 or more, Cap1 and Total are recomputed, overriding captured values. Exento is always
        ' set to 0, so the whole amount is taxable, and nothing is added to PGR1.
        Try
            With mCONCEPTOS
                Dim Años As Double
                Dim UMA As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)        ' Valor default de UMA
                If mCONCEPTOS.Item("32A").Capturado = True Then
                    Años = mCONCEPTOS.Item("32A").Cap1
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    ' Years are AntiguedadDias / 365, rounded up to the next whole year when the
                    ' fraction is 0.49 or more and kept fractional otherwise. 1000 days is 2.74
                    ' and becomes 3, while 900 days stays at about 2.47.
                    Años = mFINIQUITO.AntiguedadDias
                    Años = Años / 365
                    If (Años - Convert.ToDouble(Decimal.Truncate(Años))) >= 0.49 Then
                        Años = Convert.ToDouble(Decimal.Add(Decimal.Truncate(Años), 1))
                    Else
                        Años = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If
                ' Both tests apply the same formula, so for an F03 worker with 15 or more years
                ' the second repeats the first. Cap1 becomes years × (Antiguedad × 365), and Total
                ' is that Cap1 times SueldoDiario.
                If Años > 0 Then
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mCONCEPTOS.Item("32A").Cap1 = Años * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS.Item("32A").Cap1 = Años * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' GRATIFICACION RETIRO FIN
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 32B is paid only when captured, with Cap1 as the amount. Otherwise its Total
        ' keeps any earlier value, and no exempt split is made here.
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    '''  Proceso  #  03 PRIMA DE ANTIGUEDAD
    '''  PERCEPCIONES
    ''' </summary>
    ''' <param name="mCONCEPTOS">Concepto de PRIMA DE ANTIGUEDAD</param>
    ''' <param name="mTRABAJADOR"> Trabajador Activo</param>
    ''' <param name="mFINIQUITO"> Tipo de Finiquito</param>
    ''' <remarks>Concepto 33</remarks>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO) As Integer
        ' A daily wage above twice the exempt base is capped at that double base. Captured Cap1 is
        ' days at the capped wage, and Cap2 is an amount. Otherwise a total is computed only for
        ' key F03 or a worker Antiguedad of 15 or more, as capped wage × PrimaAntiguedad × rounded
        ' years. In any other case Total keeps its earlier value.
        Try
            Dim UMA As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS("33").Capturado = True Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Example: an exempt base of 100 and a SueldoDiario of 300 exceed 200, so 12
                    ' captured days give 12 × 200 = 2400. With a SueldoDiario of 150 they give 12
                    ' × 150 = 1800.
                    If mTRABAJADOR.SueldoDiario > UMA * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (UMA * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                ' CALCULO DE PRIMA DE ANTIGUEDAD 
                Dim Antiguedad As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' PARA DESPIDO INJUSTIFICADO
                    Antiguedad = mFINIQUITO.Antiguedad
                    ' Years round up when the fraction is 0.49 or more and are truncated
                    ' otherwise, so 4.6 becomes 5 and 4.3 becomes 4.
                    If (Antiguedad - Convert.ToDouble(Decimal.Truncate(Antiguedad))) >= 0.49 Then
                        Antiguedad = Convert.ToDouble(Decimal.Add(Decimal.Truncate(Antiguedad), 1))
                    Else
                        Antiguedad = Convert.ToDouble(Decimal.Truncate(Antiguedad))
                    End If
                    ' ANTIGUEDAD DE 15 AÑOS Y ANTIGUEDAD EFECTIVA MENOR
                    If mTRABAJADOR.SueldoDiario > UMA * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (UMA * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If

                ' This block is independent of the F03 block. For an F03 worker with 15 or more
                ' years it recomputes the same values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    ' REDONDEA ANTIGUEDAD .99 1.01
                    If (Antiguedad - Convert.ToDouble(Decimal.Truncate(Antiguedad))) >= 0.49 Then
                        Antiguedad = Convert.ToDouble(Decimal.Add(Decimal.Truncate(Antiguedad), 1))
                    Else
                        Antiguedad = Convert.ToDouble(Decimal.Truncate(Antiguedad))
                    End If
                    ' ANTIGUEDAD DE 15 AÑOS Y ANTIGUEDAD EFECTIVA MENOR
                    If mTRABAJADOR.SueldoDiario > UMA * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (UMA * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 
    ''' PREMIOS  813  814 815 816
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <returns></returns>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        ' Captured Cap1 replaces the Total, and otherwise any Total already set is kept. In both
        ' cases the Total is added to PGR1 and recorded as fully taxable, so each call adds to
        ' PGR1 again.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("40B").Capturado = True Then
                        .Item("40B").Total = .Item("40B").Cap1
                    End If
                    Dim valor As CLS_CONCEPTO
                    valor = .Item("PGR1")
                    valor.Total += .Item("40B").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap2 takes priority over Cap1, and the amount is copied to 53E. As with 40B,
    ''' the resulting Total is added to PGR1 on every call and recorded as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41A").Capturado = True Then
                        If mCONCEPTOS.Item("41A").Cap2 <> 0 Then
                            mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                        Else
                            .Item("41A").Total = .Item("41A").Cap1
                        End If
                        ' 53E mirrors the premium only in the captured case; otherwise 53E is not
                        ' touched.
                        mCONCEPTOS("53E").Total = .Item("41A").Total
                    End If
                    Dim valor As CLS_CONCEPTO
                    valor = .Item("PGR1")
                    valor.Total += .Item("41A").Total
                    .Item("41A").Exento = 0
                    .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 is days at SueldoDiario. The same amount overwrites 40B's Total, Exento and
    ''' Gravado. p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs earlier in ProcesarCalculoFiniquito, so the
    ''' PGR1 amount it added is not revised. Concept 41C itself is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("41C").Capturado = True Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    Dim valor As CLS_CONCEPTO
                    valor = .Item("PGR1")
                    valor.Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region
#Region "DEDUCCIONES"

    ''' <summary>
    ''' PROCESO # 44 DEDUCCIONES A FIN
    ''' LIQUIDACION DE FONDO DE AHORRO TRABAJADOR 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        ' The savings-fund liquidation is fully exempt. When captured, the first non-zero of Cap1,
        ' Cap2 and Cap3 is the amount; otherwise it is saved balance 54 plus this run's concept
        ' 42. EX44 is assigned here and p_44A_LiquidacionFondoAhorroEmpresa adds to it, so 44 must
        ' be computed before 44A.
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    ' LIQUIDACION DE FONDO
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
                    'FONDO DE AHORRO DEL TRABAJADOR
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    ' CALCULO DEL FONDO A FIN
                    ' FONDO FIJO
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' LIQUIDACION DE FONDO DE AHORRO EMPRESA
    ''' PROCESO # 44A DEDUCCIONES A FIN
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        ' Built like concept 44, from balance 54A plus concept 42, and fully exempt. Its exempt
        ' amount is added to EX44, so EX44 ends as the exempt sum of both funds. Example: a 54A
        ' balance of 5000 and a concept 42 of 200 give 5200.
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    ' LIQUIDACION DE FONDO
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
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    'FONDO DE AHORRO DE LA EMPRESA
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    ' CALCULO DEL FONDO A FIN
                    ' FONDO FIJO
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' COMPLEMENTO DE VALES DE DESPENSA --> 45
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        ' Voucher days are DNOM when present, else DVIG, plus SEPD and DPEND. Captured Cap1 is
        ' taken as the amount and is fully exempt. Otherwise the amount is SueldoDiario × days × a
        ' voucher factor chosen by worker type, with the exempt part limited to one exempt base
        ' per day. The split goes to concept 49 and EX49, while 45 keeps the total that
        ' d_53_VALES_DESPENSA_FIN reads later.
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            Dim VALES As Double
                            Dim TOTAL_VALES As Double
                            Dim VALES_EXENTO As Double
                            Dim TRABAJADOR_VIGENTE As Double
                            Dim VALOR_VALES_EXENTO As Double
                            Dim UMA As Double
                            Dim DELTA_VALES As Double
                            Dim VALOR_VALES_GRAVADO As Double
                            Dim DIAS_VALES As Integer
                            TRABAJADOR_VIGENTE = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula) + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                            ' When DVIG and DNOM are both zero, DIAS_VALES stays 0 before SEPD and
                            ' DPEND are added. When both are set, DNOM wins.
                            If mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total = 0 Then
                                DIAS_VALES = mCONCEPTOS.Item("DVIG").Total
                            ElseIf mCONCEPTOS.Item("DVIG").Total = 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                                DIAS_VALES = mCONCEPTOS.Item("DNOM").Total
                            ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 And mCONCEPTOS.Item("DNOM").Total <> 0 Then
                                DIAS_VALES = mCONCEPTOS.Item("DNOM").Total
                            End If
                            DIAS_VALES = DIAS_VALES + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            ' Multiplying by 30 and dividing by 30 cancel out, leaving one exempt
                            ' base per voucher day. A base of 100 and 15 days allow 1500 exempt.
                            UMA = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            VALOR_VALES_EXENTO = UMA * 30
                            VALOR_VALES_EXENTO = VALOR_VALES_EXENTO / 30 * DIAS_VALES
                            VALES = 0
                            mCONCEPTOS.Item("45").Total = VALES
                            If mCONCEPTOS.Item("45").Capturado = True Then
                                VALES = mCONCEPTOS.Item("45").Cap1
                                mCONCEPTOS.Item("45").Total = VALES
                                mCONCEPTOS("49").Total = mCONCEPTOS.Item("45").Total
                                mCONCEPTOS.Item("EX49").Total = VALES
                                mCONCEPTOS.Item("49").Exento = VALES
                                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                            Else
                                ' Worker types starting with S use ValesDespensaSp, and all others
                                ' use ValesDespensaCp, as a factor applied to salary.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                                    VALES_EXENTO = gPARAMS02.ValesDespensaSp
                                Else
                                    VALES_EXENTO = gPARAMS02.ValesDespensaCp
                                End If
                                VALES = mTRABAJADOR.SueldoDiario * DIAS_VALES * VALES_EXENTO
                                mCONCEPTOS.Item("45").Total = VALES
                                ' The exempt part is the lesser of the amount and the ceiling.
                                ' Example: a SueldoDiario of 400, 15 days and a factor of 0.1 give
                                ' 600, under 1500, so all 600 is exempt. Against a ceiling of 500,
                                ' 500 would be exempt and 100 taxed.
                                DELTA_VALES = IIf(mCONCEPTOS.Item("45").Total <= VALOR_VALES_EXENTO, mCONCEPTOS.Item("45").Total, VALOR_VALES_EXENTO)
                                mCONCEPTOS("49").Total = mCONCEPTOS.Item("45").Total
                                mCONCEPTOS.Item("EX49").Total = DELTA_VALES
                                mCONCEPTOS.Item("49").Exento = DELTA_VALES
                                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        ' The Total is reset, and then only captured input sets it: Cap2 as an amount, or, for
        ' company 003 only, Cap1 prorated over the voucher days. The prorated amount is capped at
        ' 30 exempt-base days rounded to a whole unit, yet it is recorded as fully taxable and
        ' added to PGR1.
        Try
            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS
                            Dim DiasVales As Double
                            Dim TotalDiasVales As Double
                            Dim DiasTrabajados As Double
                            .Item("45A").Total = 0
                            mTRABAJADOR.LoadKardexBasico()
                            Dim MonthDays As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            ' Current voucher days are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO.
                            ' DVAC comes from p_20A_VacacionesProporcion, which runs earlier in
                            ' ProcesarCalculoFiniquito.
                            DiasVales = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            DiasVales = DiasVales - .Item("DAUS").Total
                            DiasVales = DiasVales + .Item("DIASO").Total
                            TotalDiasVales = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            TotalDiasVales = TotalDiasVales - mANUALES.Item("DAUS").AcumuladoMensual
                            TotalDiasVales = TotalDiasVales + mANUALES.Item("DIASO").AcumuladoMensual
                            DiasTrabajados = DiasVales + TotalDiasVales
                            Dim UMA As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim Exento As Double = UMA * 30
                            Exento = Math.Round(Exento, 0)
                            If .Item("45A").Capturado = True Then
                                If .Item("45A").Cap2 <> 0 Then
                                    .Item("45A").Total = .Item("45A").Cap2
                                Else
                                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                            ' Category C divides by 30, and other categories
                                            ' divide by the calendar days of FechaInicial's month.
                                            ' Example: a Cap1 of 900 and 10 days give 300 for C,
                                            ' and 900 / 31 × 10 ≈ 290.32 in a 31-day month.
                                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasVales
                                        Else
                                            .Item("45A").Total = (.Item("45A").Cap1 / MonthDays) * DiasVales
                                        End If
                                    End If
                                    ' For companies other than 003, Total is still 0 from the
                                    ' reset when it reaches this cap.
                                    If .Item("45A").Total > Exento Then .Item("45A").Total = Exento
                                End If
                            Else
                            End If
                            Dim valor As CLS_CONCEPTO
                            valor = .Item("PGR1")
                            valor.Total += .Item("45A").Total
                            .Item("45A").Exento = 0
                            .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROCESO # 49Y
    ''' LIQUDACION CAJA DE AHORRO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        ' When captured, the first non-zero of Cap1, Cap2 and Cap3 is the amount; otherwise it is
        ' saved balance 64. No exempt or taxable split is set here. Without a balance 64, the
        ' Total keeps its earlier value.
        Try
            With mCONCEPTOS
                With mCONCEPTOS.Item("49Y")
                    If .Capturado = True Then
                        ' LIQUIDACION DE FONDO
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
                        'CAJA DE AHORRO DEL TRABAJADOR
                        If mSALDOS("64") IsNot Nothing Then
                            .Total = mSALDOS("64").Saldo
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PROCESO # 49Z
    ''' DEDUCCIONES A FIN
    ''' LIQUIDACION DE INTRETES CAJA DE AHORRO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        ' Set only when captured, from the first non-zero of Cap1, Cap2 and Cap3; otherwise Total
        ' is left as it was.
        Try
            With mCONCEPTOS
                With mCONCEPTOS.Item("49Z")
                    ' FINIQUITO 
                    If .Capturado = True Then
                        ' LIQUIDACION DE FONDO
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
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ' CALCULO DE PROVISION DE ISPT
    ''' <summary>
    ''' PROCESO # 51
    ''' SUBSIDIO PARA EL EMPLEO Y ISR
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <returns></returns>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        ' ISR and the employment subsidy are delegated to
        ' MOD_FUNCIONES.CalculaISRFiniquitoIncisoC. ProcesarCalculoFiniquito passes AplicaPagoSubs
        ' from the settlement record. Because the method is Overridable, a subclass can replace
        ' the whole ISR step.
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)           'Pago de Subsidio incluido
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DEDUCCIONES --> 53
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        ' When captured, Cap1 is the amount. Otherwise it takes concept 45's Total, with negatives
        ' floored at 0, which depends on p_45_ValesDespensa_FIN having run earlier, as it does in
        ' ProcesarCalculoFiniquito.
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' CALCULO FINIQUITOS DEVOLUCION FONDO DE AHORRO TRABAJADOR 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Integer
        ' When captured, the first non-zero of Cap1, Cap2 and Cap3 is the amount. Otherwise it is
        ' balances 54 and 54A plus twice this run's concept 42, minus the 54B already accumulated
        ' this year. Example: 5000 + 5000 + 2 × 200 − 1000 = 9400. Without a balance 54, the Total
        ' is left unchanged.
        Try
            Dim Acumulado_FondoFijoAnual As Double
            Acumulado_FondoFijoAnual = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS
                With mCONCEPTOS.Item("54B")
                    If .Capturado = True Then
                        ' LIQUIDACION DE FONDO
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
                        'FONDO DE AHORRO DEL TRABAJADOR
                        If mSALDOS("54") IsNot Nothing Then
                            .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + mCONCEPTOS("42").Total * 2 - Acumulado_FondoFijoAnual
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ' FIN FINIQUITOS
    ''' <summary>
    ''' Deducción No. 58 Cuota sindical
    ''' </summary>
    ''' <param name="mTRABAJADOR">Información general del trabajador</param>
    ''' <param name="mPERIODO">Información del periodo de proceso</param>
    ''' <param name="mCONCEPTOS">Percepciones del proceso de cálculo</param>
    ''' <returns></returns>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            Dim SueldoDiario As Double
                            SueldoDiario = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) '' SUELDO
                            ' Reset to 0 so that a worker who matches no rule below ends without a
                            ' fee. The computed branch runs only when DVIG is non-zero.
                            .Item("58").Total = 0
                            If .Item("58").Capturado = True Then
                                .Item("58").Total = .Item("58").Cap1
                            Else
                                If .Item("DVIG").Total <> 0 Then
                                    Dim valor As Double

                                    ' And binds tighter than Or here. The fixed CuotaSindicalMonto
                                    ' therefore applies either to a category S worker with a
                                    ' non-zero monto in a company outside the listed keys, or to
                                    ' company 005 with a branch other than 005, whatever the
                                    ' category or monto.
                                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" _
                                                                                   And mTRABAJADOR.ClaveCompania.Trim <> "002" _
                                                                                   And mTRABAJADOR.ClaveCompania.Trim <> "003" _
                                                                                   And mTRABAJADOR.ClaveCompania.Trim <> "004" _
                                                                                   And mTRABAJADOR.ClaveCompania.Trim <> "006" _
                                                                                   And mTRABAJADOR.ClaveCompania.Trim <> "012" _
                                                                                   And mTRABAJADOR.ClaveCompania.Trim <> "009") _
                                                                                    Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    Else
                                        ' Otherwise only category S continues. Company 003 pays 3%
                                        ' of SueldoDiario per DNOM day (400 × 0.03 × 15 = 180),
                                        ' and other companies stay at 0 unless handled below.
                                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                            If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                                            End If
                                            If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                                ' Company "009" charges twice the monto less this
                                                ' month's accumulated 58. Example: monto 100 with
                                                ' 30 accumulated gives 170.
                                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANUALES.Item("58").AcumuladoMensual
                                            End If
                                        End If
                                    End If
                                    ' FIN DE QUE SE APLICA O NO LA CUOTA
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seguro de vida croc
    ''' 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        ' Applies only to companies 009 and 012, for category S workers with at least one DNOM
        ' day. It takes captured Cap1, or tops the month up to a fixed 69: with 40 already
        ' accumulated it charges 29, and at 69 or more Total is left unchanged. Any other worker
        ' keeps the previous Total.
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                    If (mCONCEPTOS.Item("58A").Capturado = True) Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Otros descuentos
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        ' Same rule as 58A but with a monthly target of 5, so 2 already accumulated gives 3.
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" And mCONCEPTOS.Item("DNOM").Total >= 1 Then
                                    If mCONCEPTOS.Item("58B").Capturado = True Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PROCESO # 66
    ''' DEDUCCIONES A FIN
    ''' OTRAS DEDUCCIONES
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Integer
        ' Applies only when deduction 56 has a non-zero Total, and is set to 0 otherwise. When
        ' captured, it takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if none. Otherwise it
        ' tops the bimonthly accumulation up to PolizaSeguroInfonavit: a policy of 15 with 10
        ' accumulated gives 5. ProcesarCalculoFiniquito calls it after d_56_CreditoInfonavit and
        ' only when DVIG is positive.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                If mCONCEPTOS.Item("66").Capturado = True Then
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                    ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                Else
                                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then            ' PARAMETRO QUE VARIA CADA BIMESTRE PERIODO VARIABLE
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else
                                        mCONCEPTOS.Item("66").Total = 0
                                    End If
                                End If
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region
#Region "EMPRESA"

    ''' <summary>
    ''' PERCEPCIONES --> 990
    ''' DEDUCCIONES --> 990
    ''' 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        ' Set only from captured Cap1; otherwise Total is left as it was.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("99").Capturado = True Then
                            .Item("99").Total = .Item("99").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#End Region
#Region "AUXILIARES"

    ''' <summary>
    ''' Dias de incapacidad en el proceso de Finiquitos
    ''' </summary>
    ''' <param name="mTRABAJADOR">Informacion general del trabajador</param>
    ''' <param name="mPERIODO">Periodo de proceso actual</param>
    ''' <param name="mCONCEPTOS">Concepto DINCAP</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Ausentismos As Integer = 0
                        Dim TotalFaltas As Integer = 0
                        Dim dr() As DataRow
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            Dim vFechaInicio As DateTime
                            Dim vFechaFin As DateTime
                            Dim vAusentismos As DataTable
                            Dim vSelAusentismos() As DataRow
                            Dim vCriterio As String
                            Dim vDiasAusentismos As Integer = 0
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                vFechaInicio = mPERIODO.FechaCorteInicial
                                vFechaFin = mPERIODO.FechaCorteFinal
                            Else
                                vFechaInicio = mPERIODO.FechaInicial
                                vFechaFin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then vFechaInicio = mTRABAJADOR.FechaUltimoMov
                            vAusentismos = mTRABAJADOR.GetAusentismos()
                            If Not vAusentismos Is Nothing Then
                                vCriterio = "(fecha_ausentismo>=#" & Format(vFechaInicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(vFechaFin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                                vSelAusentismos = vAusentismos.Select(vCriterio)
                                vDiasAusentismos = vSelAusentismos.Length
                            End If
                            mCONCEPTOS.Item("DINCAP").Total = vDiasAusentismos
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DIASF :  Dias de falta injustificada en el proceso de Finiquitos
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        ' Captured Cap1 is the count. Otherwise, only when PagoVigencia is NO, it counts the rows
        ' in MOD_TABLAS.gdtFALTAS whose cve146 matches the worker key, capped at 6 for payroll
        ' type 1. With any other PagoVigencia, the concept is left unchanged.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim TotalFaltas As Integer = 0
                        Dim DiasAnuales As Double
                        Dim vWhere As String
                        Dim dr() As DataRow
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim vCriterio As String
                                Dim vSelAusentismos() As DataRow
                                Dim vFechaInicio As DateTime
                                Dim vFechaFin As DateTime
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vFechaInicio = mPERIODO.FechaCorteInicial
                                    vFechaFin = mPERIODO.FechaCorteFinal
                                Else
                                    vFechaInicio = mPERIODO.FechaInicial
                                    vFechaFin = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= vFechaInicio And mTRABAJADOR.FechaUltimoMov <= vFechaFin Then vFechaInicio = mTRABAJADOR.FechaUltimoMov
                                ' Quotes in the key are doubled so the Select filter stays a valid
                                ' string literal.
                                vWhere = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                                dr = MOD_TABLAS.gdtFALTAS.Select(vWhere)
                                TotalFaltas = dr.Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And TotalFaltas > 6 Then
                                    TotalFaltas = 6
                                End If
                                mCONCEPTOS.Item("DIASF").Cap1 = TotalFaltas
                                mCONCEPTOS.Item("DIASF").Total = TotalFaltas
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is used when non-zero or captured. Otherwise the result is DiasTrabajados minus DVAC,
    ''' except that with PagoConfianza, a worker type other than SA and a month-end period, days are
    ''' capped at 15 when the period has 15 or more days and more than 15 were worked. Example: 20
    ''' worked days, 3 vacation days and a 16-day period give 12. Negative results become 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Dim DiasAnual As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            'REGLAMENTO 86
                            If gPARAMS02.PagoConfianza = True Then
                                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin = True Then
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                    Else
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        End If
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates,
    ''' stores the count in DAUS and subtracts it from DVIG, floored at 0. DVIG must already hold
    ''' the worked days. Example: a DVIG of 12 with 3 absences leaves 9.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vFechaInicio As Date
                        Dim vFechaFin As Date
                        Dim vMes As Integer = mPERIODO.FechaCorteFinal.Month.ToString() - 1
                        Dim vAño As Integer = mPERIODO.FechaCorteFinal.Year.ToString

                        If vMes <= 0 Then
                            vMes = 12
                            vAño = vAño - 1
                        End If

                        vFechaInicio = "23" & "/" & vMes & "/" & vAño
                        vFechaFin = "22" & "/" & mPERIODO.FechaCorteFinal.Month.ToString() & "/" & mPERIODO.FechaCorteFinal.Year.ToString()

                        Dim vAusentismos As DataTable
                        Dim vSelAusentismos() As DataRow
                        Dim vCriterio As String
                        Dim vDiasAusentismos As Integer

                        vAusentismos = mTRABAJADOR.GetAusentismos()
                        If Not vAusentismos Is Nothing Then
                            vCriterio = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            vSelAusentismos = vAusentismos.Select(vCriterio)
                            vDiasAusentismos = vSelAusentismos.Length
                        End If
                        mCONCEPTOS.Item("DAUS").Total = 0

                        ' vDiasAusentismos is still 0 when there is no absence table, so DVIG is
                        ' then unchanged.
                        mCONCEPTOS.Item("DAUS").Total = vDiasAusentismos
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then mCONCEPTOS.Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' TOTAL DE NOMINA MAS REDONDEO AQUI SE DA LA SUMA TOTAL MAS REDONDEO LUEGO SE 
    ''' IMPRIME POR MEDIO DE SELECT  SELECT
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        ' Net pay is PERC − DEDU rounded to a whole unit. The rounding difference goes to REDO and
        ' is added to DEDU so that PERC − DEDU equals the rounded net. Example: 1234.56 gives a
        ' TOTA of 1235 and a REDO of −0.44, so DEDU falls by 0.44. Math.Round uses banker's
        ' rounding, so 1234.5 becomes 1234.
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim redondo As Double
                redondo = Math.Round(.Item("TOTA").Total, 0)
                Dim redona As Double
                redona = .Item("TOTA").Total - redondo
                redona = Math.Round(redona, 2)
                .Item("REDO").Total = redona
                .Item("TOTA").Total = redondo
                mCONCEPTOS.Item("DEDU").Total += mCONCEPTOS.Item("REDO").Total
                Return 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
            Exit Try
        End Try
    End Function
    ''' <summary>
    ''' Indemnity exemptions are delegated to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_.
    ''' ProcesarCalculoFiniquito calls it right after concepts 32, 32A, 32B and 33 are computed, so
    ''' the helper sees their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)               ' Aplica exento Seccion 32 BI
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proceso completo de cálculo del finiquito
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, LiqPrestamos As Boolean)
        ' Runs the whole settlement in a fixed order: day counts, salary and perceptions,
        ' perception application and totals, then ISR, social security, other deductions,
        ' provisions and final totals. The order matters because many steps read totals written by
        ' earlier ones. This outer Try only catches errors that escape the called methods, and
        ' such an error skips every remaining step.
        Try
            ' Auxiliares
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' SEPD is computed only for SEMANAL periods whose payroll type is not 6. The condition
            ' reads as (TipoNomina = "6") = False, evaluated left to right.
            If mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6" = False Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vacation days must be set before p_21_PRIMA_VACACIONAL_FIN_ and
            ' p_45A_ComplementoVales_FIN_, which read concept 21's capture flag and DVAC.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The aguinaldo step receives the annual accumulations in mANUALES so it can discount
            ' exempt amounts already used this year.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 41C runs after 40B, so its overwrite of 40B's Total is the value that remains.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vouchers (45) come before 45A and before d_53_VALES_DESPENSA_FIN, which reads 45's
            ' Total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '==============================================================================================================================
            '==============================================================================================================================
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  ' *************** Ajuste *************** Ajuste *************** Ajuste *************** Ajuste 
            ' Perception, exempt and taxable totals are built before deductions so the ISR step
            ' below works from them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' A P L I C A C I O N   D E   D E D U C C I O N E S
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' AplicaPagoSubs from the settlement record decides whether the ISR step includes the
            ' subsidy payment.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            '==============================================================================================================================
            '==============================================================================================================================
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit, and the housing insurance further down, run only for a positive
            ' DVIG. The insurance also needs deduction 56 to be non-zero.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                                                     ' *************** Ajuste *************** Ajuste *************** Ajuste *************** Ajuste
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perceptions are totaled a second time after all deductions and provisions, together
            ' with the deduction total, before the closing steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' The message names this routine, and any steps after the failing call are not run.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
