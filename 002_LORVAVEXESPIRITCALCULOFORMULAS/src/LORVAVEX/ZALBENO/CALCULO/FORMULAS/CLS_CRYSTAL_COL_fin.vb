' Computes the concepts of one worker's final settlement, each held in a shared concept collection
' keyed by code (such as "10", "20A", "EX10", "PGR1"), by reading and writing entries of that
' collection in place. ProcesarCalculoFiniquito runs everything in a fixed order: day counters,
' then perception concepts, totals, deductions, provisions and final totals. Later steps read
' Totals, Cap fields and Capturado flags that earlier ones left, so the order of calls carries
' meaning. Many concept methods follow one pattern: a Capturado concept takes days or an amount
' from its Cap fields, otherwise the value is derived from the worker, the mFINIQUITO record,
' saldos or gPARAMS02. Exempt shares are bounded by ceilings built from gPARAMS02.UMA_Diario or
' SalarioMinimoDf, and several methods add the taxable share into PGR1. Every method catches its
' own exceptions and shows them in a MessageBox, so a failure in one step leaves partial values
' while the remaining calls still run.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CALCULO
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CRYSTAL_COL_fin
        Inherits CLS_CRYSTAL_COL

        'Strings
        Private OPERACION As String

        '------------------------------------------------------------------------------------------------
        '-- Fecha modif     : 18/05/2015
        '------------------------------------------------------------------------------------------------
        Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

            Dim PAGO_TRABAJADOR As Double

            ' Prices concepts 10, 11, 17 and 18, each only when Capturado, and splits each into
            ' Exento and Gravado. Concepts 10, 17 and 18 draw on one shared exemption ceiling:
            ' EX10, and then EX17, are subtracted from it before the next concept is tested, so
            ' the three blocks must keep this order. Taxable shares are added into PGR1, which
            ' this method accumulates but never resets.
            Try

                With mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                    Dim PERIODO As CLS_PERIODO = mPERIODO


                    ' Only 10, 11 and EX10 are zeroed here; 17, 18, EX17, EX18 and PGR1 keep
                    ' whatever values they held before the call.
                    mCONCEPTOS("10").Total = 0
                    mCONCEPTOS("11").Total = 0
                    mCONCEPTOS("EX10").Total = 0
                    ' The multiplier comes from concept 10's Cap1 and is reused for the 17 and 18
                    ' ceilings as well: a Cap1 of 8 gives 1, a Cap1 of 9 or more gives 2, which
                    ' doubles the ceiling. IIf returns Object, so the result is converted to
                    ' Integer when it is assigned.
                    Dim MULTIPLO As Integer = IIf(mCONCEPTOS("10").Cap1 < 9, 1, 2)

                    If mCONCEPTOS("10").Capturado Then

                        ' Cap1 and Cap2 are alternative inputs: Cap1 alone is hours paid at double
                        ' the hourly rate SueldoDiario / 8, Cap2 alone is a ready amount. With
                        ' both or neither nonzero, Total stays at the zero set above. Example:
                        ' SueldoDiario 400 and Cap1 6 give 400 / 8 * 2 * 6 = 600.
                        If mCONCEPTOS("10").Cap1 <> 0 And mCONCEPTOS("10").Cap2 = 0 Then
                            mCONCEPTOS("10").Total = (TRABAJADOR.SueldoDiario / 8) * 2 * mCONCEPTOS("10").Cap1
                        End If
                        If mCONCEPTOS("10").Cap1 = 0 And mCONCEPTOS("10").Cap2 <> 0 Then
                            mCONCEPTOS("10").Total = mCONCEPTOS("10").Cap2
                        End If

                        ' The ceiling base is UMA_Diario when the concept is flagged Exento_UMA,
                        ' otherwise SalarioMinimoDf. The ceiling is five times that base times
                        ' MULTIPLO, so a base of 100 with MULTIPLO 1 gives 500.
                        Dim AplicaUMA As Double = IIf(mCONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mTOPE_HORAS_EXTRAS As Double = AplicaUMA * 5 * MULTIPLO

                        ' A worker whose SueldoDiario is at or below SalarioMinimoDf has the whole
                        ' amount exempt: Gravado comes out 0 and nothing is added to PGR1.
                        If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mCONCEPTOS("EX10").Total = mCONCEPTOS("10").Total
                            mCONCEPTOS("10").Exento = mCONCEPTOS("10").Total
                            mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                        Else
                            ' Otherwise half the amount is the exempt candidate. Continuing the
                            ' example, 600 / 2 = 300 fits under 500, so EX10 and Exento become
                            ' 300, and Gravado and the PGR1 addition are the other 300.
                            If mCONCEPTOS("10").Total / 2 <= mTOPE_HORAS_EXTRAS Then
                                mCONCEPTOS("EX10").Total = mCONCEPTOS("10").Total / 2
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("10").Total / 2
                                mCONCEPTOS("10").Exento = mCONCEPTOS("10").Total / 2
                                mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                            Else
                                ' When half the amount exceeds the ceiling, only the ceiling is
                                ' exempt. Example: Total 1200 against a ceiling of 500 gives EX10
                                ' 500, and the remaining 700 is Gravado and added to PGR1.
                                mCONCEPTOS("EX10").Total = mTOPE_HORAS_EXTRAS
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("10").Total - mTOPE_HORAS_EXTRAS
                                mCONCEPTOS("10").Exento = mTOPE_HORAS_EXTRAS
                                mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                            End If
                        End If

                    End If

                    ' Concept 11 is paid at triple the hourly rate and is wholly taxable, taking
                    ' no share of the ceiling. Example: Cap1 8 at SueldoDiario 400 gives 400 / 8 *
                    ' 3 * 8 = 1200, all of it added to PGR1.
                    If mCONCEPTOS("11").Capturado Then
                        mCONCEPTOS("11").Total = (TRABAJADOR.SueldoDiario / 8) * 3 * mCONCEPTOS("11").Cap1
                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("11").Total
                        mCONCEPTOS("11").Exento = 0
                        mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento
                    End If

                    ' Concept 17 uses the same Cap1 or Cap2 choice, but Cap1 counts whole days at
                    ' twice SueldoDiario. Its Total is not reset in this method, so with both or
                    ' neither capture nonzero it keeps the value it had before the call.
                    If mCONCEPTOS("17").Capturado Then

                        If mCONCEPTOS("17").Cap1 <> 0 And mCONCEPTOS("17").Cap2 = 0 Then
                            mCONCEPTOS("17").Total = TRABAJADOR.SueldoDiario * 2 * mCONCEPTOS("17").Cap1
                        End If
                        If mCONCEPTOS("17").Cap1 = 0 And mCONCEPTOS("17").Cap2 <> 0 Then
                            mCONCEPTOS("17").Total = mCONCEPTOS("17").Cap2
                        End If

                        Dim AplicaUMA As Double = IIf(mCONCEPTOS("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mTOPE_HORAS_EXTRAS As Double = AplicaUMA * 5 * MULTIPLO

                        If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mCONCEPTOS("EX17").Total = mCONCEPTOS("17").Total
                            mCONCEPTOS("17").Exento = mCONCEPTOS("17").Total
                            mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                        Else
                            ' The ceiling is shared, so EX10 already used part of it. Example:
                            ' ceiling 500, EX10 300 and a 17 Total of 600 give 300 + 300 = 600,
                            ' above 500, so the else branch makes EX17 500 - 300 = 200, Gravado
                            ' 400, and adds 400 to PGR1.
                            If mCONCEPTOS("17").Total / 2 + mCONCEPTOS("EX10").Total <= mTOPE_HORAS_EXTRAS Then
                                mCONCEPTOS("EX17").Total = mCONCEPTOS("17").Total / 2
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("17").Total / 2
                                mCONCEPTOS("17").Exento = mCONCEPTOS("17").Total / 2
                                mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                            Else
                                mCONCEPTOS("EX17").Total = mTOPE_HORAS_EXTRAS - mCONCEPTOS("EX10").Total
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("17").Total - mCONCEPTOS("EX17").Total
                                mCONCEPTOS("17").Exento = mTOPE_HORAS_EXTRAS - mCONCEPTOS("EX10").Total
                                mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                            End If
                        End If

                    End If

                    ' Concept 18 repeats the concept 17 rules, with Cap1 as days at twice
                    ' SueldoDiario, and is the last concept to draw on the shared ceiling.
                    If mCONCEPTOS("18").Capturado Then

                        If mCONCEPTOS("18").Cap1 <> 0 And mCONCEPTOS("18").Cap2 = 0 Then
                            mCONCEPTOS("18").Total = TRABAJADOR.SueldoDiario * 2 * mCONCEPTOS("18").Cap1
                        End If
                        If mCONCEPTOS("18").Cap1 = 0 And mCONCEPTOS("18").Cap2 <> 0 Then
                            mCONCEPTOS("18").Total = mCONCEPTOS("18").Cap2
                        End If

                        Dim AplicaUMA As Double = IIf(mCONCEPTOS("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mTOPE_HORAS_EXTRAS As Double = AplicaUMA * 5 * MULTIPLO

                        If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mCONCEPTOS("EX18").Total = mCONCEPTOS("18").Total
                            mCONCEPTOS("18").Exento = mCONCEPTOS("18").Total
                            mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                        Else
                            ' Both EX10 and EX17 are subtracted from the ceiling, as they stand in
                            ' the collection at this point. Example: ceiling 500 with EX10 300 and
                            ' EX17 200 leaves nothing, so any 18 amount above zero takes the else
                            ' branch, EX18 becomes 0 and the whole amount is Gravado and added to
                            ' PGR1.
                            If mCONCEPTOS("18").Total / 2 + mCONCEPTOS("EX10").Total + mCONCEPTOS("EX17").Total <= mTOPE_HORAS_EXTRAS Then
                                mCONCEPTOS("EX18").Total = mCONCEPTOS("18").Total / 2
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("18").Total / 2
                                mCONCEPTOS("18").Exento = mCONCEPTOS("18").Total / 2
                                mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                            Else
                                mCONCEPTOS("EX18").Total = mTOPE_HORAS_EXTRAS - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("18").Total - mCONCEPTOS("EX18").Total
                                mCONCEPTOS("18").Exento = mTOPE_HORAS_EXTRAS - mCONCEPTOS("EX10").Total - mCONCEPTOS("EX17").Total
                                mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                            End If
                        End If

                    End If

                End With

            Catch Exp As Exception
                ' The exception is shown and swallowed, so the caller goes on with whatever totals
                ' were already written before the failure.
                MessageBox.Show("HORAS_EXTRAS_() : " & Exp.Message)
            End Try

        End Function

        ''' <summary>
        ''' Computes concept 19 as a unit count times SueldoDiario times gPARAMS02.PrimaDominical,
        ''' with an exempt limit of the base rate per unit. Cap2 takes precedence as the unit count;
        ''' the Cap1 route first checks three exclusion lists and the worker's rest days, and can
        ''' clear Capturado and stop instead of paying.
        ''' </summary>
        Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' The block runs when either capture is nonzero or the concept is Capturado; a
                ' Capturado concept with both captures at zero passes this test but matches
                ' neither branch below, so nothing is written.
                If mCONCEPTO("19").Cap1 <> 0 Or mCONCEPTO("19").Cap2 <> 0 Or mCONCEPTO("19").Capturado Then

                    If mCONCEPTO("19").Cap2 <> 0 Then

                        ' Example: Cap2 2, SueldoDiario 500 and PrimaDominical 0.25 give 250. With
                        ' a base of 100 the exempt limit is 100 * 2 = 200, so EX19 and Exento
                        ' become 200 and the remaining 50 is Gravado and added to PGR1.
                        mCONCEPTO("19").Total = mCONCEPTO("19").Cap2 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim AplicaUMA As Double = IIf(mCONCEPTO("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If mCONCEPTO("19").Total > AplicaUMA * mCONCEPTO("19").Cap2 Then
                            mCONCEPTO("EX19").Total = AplicaUMA * mCONCEPTO("19").Cap2
                            mCONCEPTO("PGR1").Total += (mCONCEPTO("19").Total - AplicaUMA * mCONCEPTO("19").Cap2)
                            mCONCEPTO("19").Exento = AplicaUMA * mCONCEPTO("19").Cap2
                            mCONCEPTO("19").Gravado = mCONCEPTO("19").Total - mCONCEPTO("19").Exento
                        Else
                            ' At or under the limit the whole amount is exempt and PGR1 is not
                            ' touched.
                            mCONCEPTO("EX19").Total = mCONCEPTO("19").Total
                            mCONCEPTO("19").Exento = mCONCEPTO("19").Total
                            mCONCEPTO("19").Gravado = mCONCEPTO("19").Total - mCONCEPTO("19").Exento
                        End If

                    ElseIf mCONCEPTO("19").Cap1 <> 0 Then

                        ' Only a whole listed key counts as excluded, and a blank key never does.
                        If Trabajador.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & Trabajador.TipoTrabajador.Trim & ",") <> 0 Then
                            ' A match ends the method with Capturado cleared and without writing
                            ' Total, EX19, Exento or Gravado, so those keep whatever values they
                            ' had before the call.
                            mCONCEPTO("19").Capturado = False
                            Exit Function
                        End If

                        ' The department and position lists are tested the same way, in this
                        ' order, and the first match ends the method. Spaces are removed from each
                        ' list before the search, so a list written as "D1, D2" is searched as
                        ' ",D1,D2,".
                        If Trabajador.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & Trabajador.ClaveDepartamento.Trim & ",") <> 0 Then
                            mCONCEPTO("19").Capturado = False
                            Exit Function
                        End If

                        If Trabajador.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & Trabajador.ClavePuesto.Trim & ",") <> 0 Then
                            mCONCEPTO("19").Capturado = False
                            Exit Function
                        End If

                        ' A worker whose trimmed Descanso1 or Descanso2 equals DOMINGO is excluded
                        ' the same way, with Capturado cleared and nothing else written.
                        If Trabajador.Descanso1.Trim = "DOMINGO" Or Trabajador.Descanso2.Trim = "DOMINGO" Then
                            mCONCEPTO("19").Capturado = False
                            Exit Function
                        Else
                            ' Same computation as the Cap2 route with Cap1 as the unit count.
                            ' Example: Cap1 3, SueldoDiario 400 and PrimaDominical 0.25 give 300
                            ' against a limit of 100 * 3 = 300; the limit is not exceeded, so all
                            ' 300 is exempt.
                            mCONCEPTO("19").Total = mCONCEPTO("19").Cap1 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim AplicaUMA As Double = IIf(mCONCEPTO("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If mCONCEPTO("19").Total > AplicaUMA * mCONCEPTO("19").Cap1 Then
                                mCONCEPTO("EX19").Total = AplicaUMA * mCONCEPTO("19").Cap1
                                mCONCEPTO("PGR1").Total += (mCONCEPTO("19").Total - AplicaUMA * mCONCEPTO("19").Cap1)
                                mCONCEPTO("19").Exento = AplicaUMA * mCONCEPTO("19").Cap1
                                mCONCEPTO("19").Gravado = mCONCEPTO("19").Total - mCONCEPTO("19").Exento
                            Else
                                mCONCEPTO("EX19").Total = mCONCEPTO("19").Total
                                mCONCEPTO("19").Exento = mCONCEPTO("19").Total
                                mCONCEPTO("19").Gravado = mCONCEPTO("19").Total - mCONCEPTO("19").Exento
                            End If

                        End If

                    End If

                End If

            Catch Exp As Exception
                MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & Exp.Message)
            End Try

        End Function
        ''' <summary>
        ''' Fills concept 20A with a day count and its amount, sets DVAC from 20A's Cap1, and seeds
        ''' concept 21's Cap1 so that the later p_21_PRIMA_VACACIONAL_FIN_ call takes its captured
        ''' route. An uncaptured 20A gets its days either prorated since the last anniversary or,
        ''' for ClaveFiniquito F09, looked up by whole years of service.
        ''' </summary>
        Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Try

                ' A captured 20A takes Cap1 as days times SueldoDiario or, when Cap1 is zero, Cap2
                ' as the amount; either way the amount is wholly taxable and added to PGR1.
                If mCONCEPTO("20A").Capturado Then
                    If mCONCEPTO("20A").Cap1 <> 0 Then
                        mCONCEPTO("20A").Total = mCONCEPTO("20A").Cap1 * Trabajador.SueldoDiario
                    Else
                        mCONCEPTO("20A").Total = mCONCEPTO("20A").Cap2
                    End If
                    mCONCEPTO("PGR1").Total += mCONCEPTO("20A").Total
                    mCONCEPTO("20A").Exento = 0
                    mCONCEPTO("20A").Gravado = mCONCEPTO("20A").Total - mCONCEPTO("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        mCONCEPTOS("21").Cap1 = 0
                        'igualamos el CAPTURADO al NO, para que lo vuelva a genera 
                        '-----si ya lo calculamos anteriromente
                        mCONCEPTOS("21").Capturado = False
                        Dim mVACACIONES_PROPORCIONALES As Double = 0
                        ' The window starts at the anniversary fnUltimoAniversario returns for
                        ' FechaIngreso; if FechaBaja falls before that date, the window starts one
                        ' year earlier, so a FechaBaja just before an anniversary counts from the
                        ' previous one.
                        Dim ULTIMO_ANIVERSARIO As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < ULTIMO_ANIVERSARIO Then
                            ULTIMO_ANIVERSARIO = DateAdd(DateInterval.Year, -1, ULTIMO_ANIVERSARIO)
                        End If
                        ' The day count includes both ends. Example: PrestacionVacaciones 12 over
                        ' 182 days gives 12 / 365 * 182 = 5.98 days, and at SueldoDiario 400 an
                        ' amount of 2393.42.
                        Dim DIAS_TRANSCURRIDOS As Integer = DateDiff(DateInterval.Day, ULTIMO_ANIVERSARIO, mFINIQUITO.FechaBaja) + 1
                        Dim FACTOR_VACACIONES As Double = Trabajador.PrestacionVacaciones / 365
                        ' The quantity starts from mVACACIONES_PROPORCIONALES, which is 0 here, so
                        ' it is the prorated days alone.
                        Dim VACACIONES_ANUALES_CANTIDAD As Double = mVACACIONES_PROPORCIONALES
                        VACACIONES_ANUALES_CANTIDAD += (FACTOR_VACACIONES * DIAS_TRANSCURRIDOS)
                        Dim VACACIONES_ANUALES_IMPORTE As Double = VACACIONES_ANUALES_CANTIDAD * Trabajador.SueldoDiario
                        Dim mPRIMA_VACACIONAL_ANUAL As Double
                        mPRIMA_VACACIONAL_ANUAL = (VACACIONES_ANUALES_IMPORTE + mCONCEPTOS("20A").Total) * (Trabajador.PrestacionPrimaVacacional / 100)
                        ' Cap1 keeps the fractional day count, which later becomes DVAC and
                        ' concept 21's Cap1; the amount is wholly taxable and added to PGR1.
                        mCONCEPTO("20A").Cap1 = VACACIONES_ANUALES_CANTIDAD
                        mCONCEPTO("20A").Total = VACACIONES_ANUALES_IMPORTE
                        mCONCEPTO("PGR1").Total += VACACIONES_ANUALES_IMPORTE
                        mCONCEPTO("20A").Exento = 0
                        mCONCEPTO("20A").Gravado = mCONCEPTO("20A").Total - mCONCEPTO("20A").Exento

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                        '--Saldo a Favior de vacaciones
                        '--- Se manda a traer los días proporcionales del año de la beca
                        mCONCEPTOS("21").Cap1 = 0
                        'igualamos el CAPTURADO al NO, para que lo vuelva a genera 
                        '-----si ya lo calculamos anteriromente
                        mCONCEPTOS("21").Capturado = False
                        Dim DiasTranscurridos As Integer
                        Dim mCantidad As Double = 0
                        ' Years of service are the inclusive day count divided by 365 with integer
                        ' division: 801 days give 2, and anything under 365 gives 0 before the
                        ' next step raises it.
                        DiasTranscurridos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        DiasTranscurridos = DiasTranscurridos \ 365
                        DiasTranscurridos = Convert.ToInt32(Decimal.Truncate(DiasTranscurridos))
                        'si el trabajador tiene menos de un año y lleva el 10, lo ponemos de 1 año.
                        DiasTranscurridos = IIf(DiasTranscurridos <= 0, 1, DiasTranscurridos)
                        ' The days come from column VACACIONES_DIF of the first row of the table
                        ' FactoresDiferentes returns for the company, the fixed keys "SAE" and
                        ' "SA" and the year count. A Nothing table or a DBNull value leaves 0
                        ' days.
                        Dim mTABLA As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasTranscurridos)
                        If mTABLA IsNot Nothing Then
                            Dim mROW As DataRow = mTABLA.Rows(0)
                            mCantidad = IIf(Not IsDBNull(mROW("VACACIONES_DIF")), mROW("VACACIONES_DIF"), 0)
                        End If
                        ' Cap1 holds the looked-up days and the amount is days times SueldoDiario,
                        ' wholly taxable; this branch makes no PGR1 addition, and Cap1 still feeds
                        ' DVAC and concept 21 below.
                        mCONCEPTO("20A").Cap1 = mCantidad
                        mCONCEPTO("20A").Total = mCantidad * Trabajador.SueldoDiario
                        mCONCEPTO("20A").Exento = 0
                        mCONCEPTO("20A").Gravado = mCONCEPTO("20A").Total - mCONCEPTO("20A").Exento

                    End If

                End If

                'Dias de Vacaciones
                mCONCEPTOS("DVAC").Total = mCONCEPTO("20A").Cap1

                ' DVAC has just been set from 20A's Cap1 on every path. Concept 21 is then seeded
                ' only when it has no Cap3 and is not Capturado; on the uncaptured 20A paths it
                ' was cleared above, so its Cap1 becomes 20A's Cap1 (for example 5.98) and
                ' Capturado turns True. After a captured 20A, concept 21 is seeded only if it was
                ' neither captured nor given a Cap1 or Cap3.
                If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                    If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                        mCONCEPTOS("21").Cap1 = mCONCEPTO("20A").Cap1
                        mCONCEPTOS("21").Capturado = True
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Fills concept 20B from a day balance: the captured Cap1, or, when mFINIQUITO.PagaVac is
        ''' "SI", the SALDO, PRESTACION and DURACION of the first gdtVACACIONESSALDOS row for the
        ''' worker key. Total is the balance times SueldoDiario and is wholly taxable.
        ''' </summary>
        Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
            Try

                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mFIN As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO
                Dim mROW() As DataRow
                Dim mSALDO As Integer = 0
                Dim mPRESTACION As Integer = 0
                Dim mDURACION As Integer = 0
                ' A captured 20B keeps only its Cap1; Cap2 and Cap3 are overwritten with 0 further
                ' down because PRESTACION and DURACION stay 0 on this path.
                If mCONCEPTO("20B").Capturado Then
                    mSALDO = mCONCEPTO("20B").Cap1
                Else

                    If mFIN.PagaVac = "SI" Then
                        '>>--------------  Saldo auxiliar 
                        mROW = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFIN.ClaveTrabajador, "'", "''") & "'")
                        If mROW.Length > 0 Then
                            ' The row values go into Integer variables, so a fractional SALDO is
                            ' rounded to whole days by the conversion.
                            mSALDO = mROW(0)("SALDO")
                            mPRESTACION = mROW(0)("PRESTACION")
                            mDURACION = mROW(0)("DURACION")
                            mCONCEPTO("20B").Cap1 = mSALDO
                            mCONCEPTO("20B").Cap2 = mPRESTACION
                            mCONCEPTO("20B").Cap3 = mDURACION
                        End If

                    End If

                End If

                ' These writes repeat the ones above and also cover the captured and not-found
                ' cases, where PRESTACION and DURACION are 0. Example: SALDO 6 at SueldoDiario 400
                ' gives Total 2400, Exento 0 and Gravado 2400.
                mCONCEPTO("20B").Cap1 = mSALDO
                mCONCEPTO("20B").Cap2 = mPRESTACION
                mCONCEPTO("20B").Cap3 = mDURACION

                mCONCEPTO("20B").Total = mSALDO * mTRA.SueldoDiario
                mCONCEPTO("20B").Exento = 0
                mCONCEPTO("20B").Gravado = mCONCEPTO("20B").Total

            Catch ex As Exception
                MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Picks between p_21_PRIMA_VACACIONAL_CAPTURADA_ and p_21_PRIMA_VACACIONAL_PROPORCIONAL_:
        ''' concept 21 being Capturado, or having a nonzero Cap3, selects the captured variant.
        ''' Since p_20A_VacacionesProporcion normally marks 21 Capturado just before this call, the
        ''' proportional variant runs only when 21 arrives neither Capturado nor with a Cap3.
        ''' </summary>
        Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mCONA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If mCONCEPTO("21").Capturado = True Or mCONCEPTO("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRA, mPER, mCONCEPTO, mCONA)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRA, mPER, mCONCEPTO, mCONA)
                End If

            Catch Exp As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & Exp.Message)
            End Try
        End Function
        ''' <summary>
        ''' Computes concept 30 and its exempt share against the yearly ceiling that remains after
        ''' the EX30 amount already accumulated. An uncaptured 30 is prorated over the days from the
        ''' start of FechaBaja's year, or FechaIngreso if later, less counted absences; for F09 its
        ''' days come from a lookup by whole years of service.
        ''' </summary>
        Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

            Try
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRA As CLS_TRABAJADOR = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO

                ' A captured 30 takes Cap1 as the amount itself, not as days, and uses Cap2 only
                ' when Cap1 is 0.
                If mCONCEPTO("30").Capturado Then
                    If mCONCEPTO("30").Cap1 <> 0 Then
                        mCONCEPTO("30").Total = mCONCEPTO("30").Cap1
                    ElseIf mCONCEPTO("30").Cap2 <> 0 Then
                        mCONCEPTO("30").Total = mCONCEPTO("30").Cap2
                    Else
                        mCONCEPTO("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim() <> "F09" Then
                        ' The year is taken from the termination date.
                        Dim INICIO_ANO As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' A FechaIngreso inside that year moves the start of the window to the
                        ' hire date.
                        If mFINIQUITO.FechaIngreso >= INICIO_ANO Then
                            INICIO_ANO = mFINIQUITO.FechaIngreso
                        End If

                        '*******************************************************************************************
                        '*******************************************************************************************
                        '******************************  RESTAMOS LOS ******** DE AUSENTISMO  **********************
                        '*******************************************************************************************
                        Dim mDIAS_AUSENTISMO As Integer
                        ' Each GetAusentismos row dated inside the window with type F, P, X or S
                        ' counts as one day; when the table is Nothing the count stays 0. The
                        ' dates are written as #MM/dd/yyyy# literals, the form DataTable.Select
                        ' parses independently of the current culture.
                        Dim mTABLE As DataTable = mTRA.GetAusentismos
                        If mTABLE IsNot Nothing Then
                            Dim filter As String = "(fecha_ausentismo>=#" & Format(INICIO_ANO, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            Dim mROW() As DataRow = mTABLE.Select(filter)
                            mDIAS_AUSENTISMO = mROW.Length
                        End If

                        ' Example: 181 inclusive days less 1 absence give 180; PrestacionAguinaldo
                        ' 15 then gives 15 / 365 * 180 = 7.40 days, and at SueldoDiario 400 an
                        ' amount of 2958.90.
                        Dim DIAS_TRANSCURRIDOS As Integer = DateDiff(DateInterval.Day, INICIO_ANO, mFINIQUITO.FechaBaja) + 1
                        DIAS_TRANSCURRIDOS = DIAS_TRANSCURRIDOS - mDIAS_AUSENTISMO
                        Dim FACTOR_AGUINALDO As Double = mTRA.PrestacionAguinaldo / 365

                        Dim AGUINALDO_ANUAL_CANTIDAD As Double = FACTOR_AGUINALDO * DIAS_TRANSCURRIDOS
                        Dim AGUINALDO_ANUAL_IMPORTE As Double = AGUINALDO_ANUAL_CANTIDAD * mTRA.SueldoDiario

                        mCONCEPTOS("30").Cap1 = AGUINALDO_ANUAL_CANTIDAD
                        mCONCEPTOS("30").Total = AGUINALDO_ANUAL_IMPORTE
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim() = "F09" Then
                        '--- Se manda a traer los días proporcionales del aguinaldo de la beca
                        Dim DiasTranscurridos As Integer
                        ' Whole years are worked out as in p_20A_VacacionesProporcion: the
                        ' inclusive day count divided by 365 with integer division, then raised to
                        ' at least 1.
                        DiasTranscurridos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        DiasTranscurridos = DiasTranscurridos \ 365
                        DiasTranscurridos = Convert.ToInt32(Decimal.Truncate(DiasTranscurridos))
                        'si el trabajador tiene menos de un año y lleva el 10, lo ponemos de 1 año.
                        DiasTranscurridos = IIf(DiasTranscurridos <= 0, 1, DiasTranscurridos)
                        ' mCantidad is an Integer here, so an AGUINALDO_DIF value with a fraction
                        ' is rounded to whole days, while the same lookup in
                        ' p_20A_VacacionesProporcion keeps a Double.
                        Dim mCantidad As Integer = 0
                        Dim mTABLA As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasTranscurridos)
                        If mTABLA IsNot Nothing Then
                            Dim mROW As DataRow = mTABLA.Rows(0)
                            mCantidad = IIf(Not IsDBNull(mROW("AGUINALDO_DIF")), mROW("AGUINALDO_DIF"), 0)
                        End If
                        mCONCEPTOS("30").Cap1 = mCantidad
                        mCONCEPTOS("30").Total = mCantidad * mTRA.SueldoDiario
                    End If
                End If

                ' The ceiling is 30 times UMA_Diario or SalarioMinimoDf, chosen by Exento_UMA,
                ' less EX30 already accumulated in the year, and never below 0. Example: a base of
                ' 100 gives 3000; with 1000 already exempt 2000 remain, so a Total of 2958.90
                ' splits into 2000 exempt and 958.90 Gravado.
                Dim AguiAplicaCon As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                '*---- AGUINALDO EXENTO 
                AguiAplicaCon -= mANUALES("EX30").AcumuladoAnual
                AguiAplicaCon = IIf(AguiAplicaCon < 0, 0, AguiAplicaCon)
                ' The three branches cover every case because the remaining ceiling is at least 0;
                ' when it is 0 the whole amount is Gravado. This method makes no PGR1 addition.
                If mCONCEPTOS("30").Total > AguiAplicaCon And AguiAplicaCon > 0 Then
                    mCONCEPTOS("EX30").Total = AguiAplicaCon
                    mCONCEPTOS("30").Exento = AguiAplicaCon
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                ElseIf mCONCEPTOS("30").Total <= AguiAplicaCon And AguiAplicaCon > 0 Then
                    mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                    mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                ElseIf AguiAplicaCon = 0 Then
                    mCONCEPTOS("EX30").Total = 0
                    mCONCEPTOS("30").Exento = 0
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                End If
            Catch Exp As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & Exp.Message)
            End Try

        End Function
        ''' <summary>
        ''' Fills concept 32 without setting Exento or Gravado. A capture applies unless
        ''' ClaveFiniquito is F05: Cap1 as days times SueldoDiario, otherwise Cap2 or Cap3 as the
        ''' amount. Otherwise the first nonzero of AntiguedadMonto, IndemnizacionMeses,
        ''' IndeminizacionDias and AntiguedadDias on mFINIQUITO sets Cap1 as days and Total, and
        ''' under F05 Cap3 replaces SueldoDiario as the daily rate.
        ''' </summary>
        Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

            Try
                Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("32")

                If mCONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' A fixed amount is turned back into days: AntiguedadMonto 12000 at
                            ' SueldoDiario 400 gives Cap1 30. Months count as 30 days, so
                            ' IndemnizacionMeses 3 gives Cap1 90 and Total 36000. With all four
                            ' fields at 0 the concept is left as it was.
                            mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            mCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                            mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                            mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        '--------- DIF INDEMNIZACION
                        'CAPTURA
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Under F05 even a captured concept reaches this branch, and Cap3 must
                            ' already hold the daily rate that every product and the division
                            ' below use.
                            mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mCONCEPTO.Cap3
                            mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            mCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mCONCEPTO.Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                            mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mCONCEPTO.Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                            mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mCONCEPTO.Cap3
                        End If
                    End If

                End If

            Catch Exp As Exception
                MessageBox.Show("p_32_Indemnizacion : " & Exp.Message)
            End Try
        End Function
        ''' <summary>
        ''' Fills concept 32A, wholly taxable. The year count is the captured Cap1, with Cap2 as the
        ''' amount, or AntiguedadDias / 365 rounded up to the next whole year when its fraction is
        ''' 0.49 or more. For ClaveFiniquito F03, or a worker Antiguedad of 15 or more, Cap1 and
        ''' Total are then recomputed from that year count, replacing a captured amount too.
        ''' </summary>
        Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
            Try
                With mCONCEPTOS
                    Dim ExentoUMA As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim mCANTIDAD_ANOS As Double
                    If mCONCEPTOS("32A").Capturado Then
                        mCANTIDAD_ANOS = mCONCEPTOS("32A").Cap1
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
                    Else
                        mCANTIDAD_ANOS = mFINIQUITO.AntiguedadDias
                        mCANTIDAD_ANOS = mCANTIDAD_ANOS / 365
                        ' Example: 1000 days give 2.74, whose fraction 0.74 rounds up to 3; 900
                        ' days give 2.47, whose fraction is under 0.49, so 2.47 is kept as is
                        ' rather than truncated. Decimal.Truncate reaches the Double through an
                        ' implicit Decimal conversion.
                        If mCANTIDAD_ANOS - Convert.ToDouble(Decimal.Truncate(mCANTIDAD_ANOS)) >= 0.49 Then
                            mCANTIDAD_ANOS = Decimal.Add(Decimal.Truncate(mCANTIDAD_ANOS), Decimal.One)
                        Else
                            mCANTIDAD_ANOS = mFINIQUITO.AntiguedadDias / 365
                        End If
                    End If

                    If mCANTIDAD_ANOS > 0 Then
                        If mFINIQUITO.ClaveFiniquito = "F03" Then
                            ' Cap1 becomes the year count times Antiguedad * 365 and Total that
                            ' figure times SueldoDiario; both conditions apply the same formula,
                            ' so meeting both gives the same result.
                            mCONCEPTOS("32A").Cap1 = mCANTIDAD_ANOS * (mTRABAJADOR.Antiguedad * 365)
                            mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                        End If
                        If mTRABAJADOR.Antiguedad >= 15 Then
                            mCONCEPTOS("32A").Cap1 = mCANTIDAD_ANOS * (mTRABAJADOR.Antiguedad * 365)
                            mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                        End If
                    End If
                    ' Exento is set to 0 on every path, so Gravado equals Total.
                    mCONCEPTOS("32A").Exento = 0
                    mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

                End With

            Catch Exp As Exception
                MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & Exp.Message)
            End Try
        End Function

        ''' <summary>
        ''' Concept 32B is set here only from a capture, with Cap1 as Total; an uncaptured 32B keeps
        ''' whatever Total it had.
        ''' </summary>
        Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    If mCONCEPTOS("32B").Capturado Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    End If

                End With

            Catch Exp As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & Exp.Message)
            End Try

        End Function

        ''' <summary>
        ''' Fills concept 33 with no exempt split. The daily rate is capped at twice the base chosen
        ''' by AplicaUma, UMA_Diario for "SI" and otherwise SalarioMinimoDf. A captured Cap1 counts
        ''' days at that capped rate and Cap2 is an amount; otherwise, for F03 or a worker
        ''' Antiguedad of 15 or more, Total is the capped rate times PrimaAntiguedad times rounded
        ''' service years.
        ''' </summary>
        Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

            Try

                Dim ExentoUMA As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mANTIGUEDAD As Double

                If mCONCEPTOS("33").Capturado Then
                    If mCONCEPTOS("33").Cap1 <> 0 Then
                        ' Example: a base of 100 caps the rate at 200; SueldoDiario 400 is above
                        ' it, so Cap1 12 gives 12 * 200 = 2400, while SueldoDiario 150 would give
                        ' 12 * 150 = 1800.
                        If mTRABAJADOR.SueldoDiario > ExentoUMA * 2 Then
                            mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (ExentoUMA * 2)
                        Else
                            mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                    Else
                        mCONCEPTOS("33").Total = 0
                    End If
                Else

                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mANTIGUEDAD = mFINIQUITO.Antiguedad
                        ' Service years round up at a fraction of 0.49 or more and are truncated
                        ' otherwise, unlike p_32A, which keeps the fraction: 7.6 becomes 8 and 7.3
                        ' becomes 7.
                        If mANTIGUEDAD - Convert.ToDouble(Decimal.Truncate(mANTIGUEDAD)) >= 0.49 Then
                            mANTIGUEDAD = Decimal.Add(Decimal.Truncate(mANTIGUEDAD), Decimal.One)
                        Else
                            mANTIGUEDAD = Convert.ToDouble(Decimal.Truncate(mANTIGUEDAD))
                        End If

                        If mTRABAJADOR.SueldoDiario > ExentoUMA * 2 Then
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' Example: rate capped at 200, PrimaAntiguedad 12 and 8 years give 200
                            ' * 12 * 8 = 19200. Cap1 records PrimaAntiguedad, not a day count.
                            mCONCEPTOS("33").Total = (ExentoUMA * 2) * mFINIQUITO.PrimaAntiguedad * mANTIGUEDAD
                        Else
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mANTIGUEDAD
                        End If
                    End If

                    ' This block repeats the F03 computation when the worker's Antiguedad is 15 or
                    ' more; the test reads mTRABAJADOR.Antiguedad while the years come from
                    ' mFINIQUITO.Antiguedad.
                    If mTRABAJADOR.Antiguedad >= 15 Then

                        mANTIGUEDAD = mFINIQUITO.Antiguedad
                        If mANTIGUEDAD - Convert.ToDouble(Decimal.Truncate(mANTIGUEDAD)) >= 0.49 Then
                            mANTIGUEDAD = Decimal.Add(Decimal.Truncate(mANTIGUEDAD), Decimal.One)
                        Else
                            mANTIGUEDAD = Convert.ToDouble(Decimal.Truncate(mANTIGUEDAD))
                        End If

                        If mTRABAJADOR.SueldoDiario > ExentoUMA * 2 Then
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS("33").Total = (ExentoUMA * 2) * mFINIQUITO.PrimaAntiguedad * mANTIGUEDAD
                        Else
                            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mANTIGUEDAD
                        End If

                    End If

                End If

            Catch Exp As Exception
                MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & Exp.Message)
            End Try

        End Function

        ''' <summary>
        ''' A captured 40B takes Cap1 as Total; captured or not, the current Total is then added to
        ''' PGR1 and made wholly taxable. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later in
        ''' ProcesarCalculoFiniquito and can rewrite 40B after its amount has already been added
        ''' here.
        ''' </summary>
        Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS

                    Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                    Dim PERIODO As CLS_PERIODO = mPERIODO

                    If mCONCEPTOS("40B").Capturado Then
                        mCONCEPTOS("40B").Total = mCONCEPTOS("40B").Cap1
                    End If

                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("40B").Total
                    mCONCEPTOS("40B").Exento = 0
                    mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento

                End With

            Catch Exp As Exception
                MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & Exp.Message)
            End Try

        End Function

        ''' <summary>
        ''' A captured 41A takes Cap2 as the amount when nonzero, otherwise Cap1, and copies the
        ''' result into 53E. Captured or not, 41A's Total is added to PGR1 and made wholly taxable.
        ''' </summary>
        Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS

                    Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                    If mCONCEPTOS("41A").Capturado Then

                        If mCONCEPTOS("41A").Cap2 <> 0 Then
                            mCONCEPTOS("41A").Total = mCONCEPTOS("41A").Cap2
                        Else
                            mCONCEPTOS("41A").Total = mCONCEPTOS("41A").Cap1
                        End If
                        mCONCEPTOS("53E").Total = mCONCEPTOS("41A").Total
                    End If

                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("41A").Total
                    mCONCEPTOS("41A").Exento = 0
                    mCONCEPTOS("41A").Gravado = mCONCEPTOS("41A").Total - mCONCEPTOS("41A").Exento

                End With

            Catch Exp As Exception
                MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & Exp.Message)
            End Try

        End Function
        ''' <summary>
        ''' A captured 41C takes Cap1 as days at SueldoDiario, and the result also replaces 40B's
        ''' Total, with 40B made wholly taxable. Example: Cap1 2 at SueldoDiario 400 gives 800 for
        ''' both. Captured or not, 41C's Total is added to PGR1.
        ''' </summary>
        Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS

                    Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                    'cc
                    If mCONCEPTOS("41C").Capturado Then
                        mCONCEPTOS("41C").Total = mCONCEPTOS("41C").Cap1 * TRABAJADOR.SueldoDiario
                        '------------------------------------------------------------------------
                        mCONCEPTOS("40B").Total = mCONCEPTOS("41C").Total
                        mCONCEPTOS("40B").Exento = 0
                        mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento
                    End If
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("41C").Total
                    mCONCEPTOS("41C").Exento = 0
                    mCONCEPTOS("41C").Gravado = mCONCEPTOS("41C").Total - mCONCEPTOS("41C").Exento

                End With

            Catch Exp As Exception
                MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & Exp.Message)
            End Try

        End Function
        ''' <summary>
        ''' Fills concept 44, wholly exempt: a capture takes the first nonzero of Cap1, Cap2 and
        ''' Cap3; otherwise Total is the 54 saldo, when present, plus concept 42's Total. EX44 is
        ''' assigned here rather than added to, so this must run before
        ''' p_44A_LiquidacionFondoAhorroEmpresa, which adds its own exempt amount onto EX44.
        ''' </summary>
        Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)

            Try
                Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                    mCONCEPTO.Exento = mCONCEPTO.Total
                    mCONCEPTOS("EX44").Total = mCONCEPTO.Exento
                Else
                    ' Without a 54 saldo, Total and Exento keep their earlier values and concept
                    ' 42 is added onto them. Example: a saldo of 5000 and 42 at 250 give Total,
                    ' Exento and EX44 of 5250.
                    If mSALDOS("54") IsNot Nothing Then
                        mCONCEPTO.Total = mSALDOS("54").Saldo
                        mCONCEPTO.Exento = mSALDOS("54").Saldo
                    End If

                    mCONCEPTO.Total += mCONCEPTOS("42").Total
                    mCONCEPTO.Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total = mCONCEPTO.Exento
                End If
            Catch Exp As Exception
                MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & Exp.Message)
            End Try
        End Function
        ''' <summary>
        ''' Mirrors p_44 with the 54A saldo but adds into EX44 instead of assigning it. Example:
        ''' after p_44 left EX44 at 5250, a 54A saldo of 5000 plus 42 at 250 brings EX44 to 10500.
        ''' </summary>
        Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)

            Try
                Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44A")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                    mCONCEPTO.Exento = mCONCEPTO.Total
                    mCONCEPTOS("EX44").Total += mCONCEPTO.Exento
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        mCONCEPTO.Total = mSALDOS("54A").Saldo
                        mCONCEPTO.Exento = mSALDOS("54A").Saldo
                    End If

                    mCONCEPTO.Total += mCONCEPTOS("42").Total
                    mCONCEPTO.Exento += mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total += mCONCEPTO.Exento
                End If
            Catch Exp As Exception
                MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & Exp.Message)
            End Try
        End Function
        ''' <summary>
        ''' Computes concept 45 and mirrors it into 49 with the same exempt split, capped at 30
        ''' times the base chosen by Exento_UMA. A captured Cap1 is the amount and is wholly exempt
        ''' on 49; otherwise the amount is SueldoDiario times a day count times a gPARAMS02 rate
        ''' chosen by the first letter of TipoTrabajador.
        ''' </summary>
        Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim Concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim Anual As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim ACUMULADO As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(Trabajador.Clave.Trim, Periodo.Ejercicio, Periodo.MesAcumula)
                ACUMULADO += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(Trabajador.Clave.Trim, Periodo.Ejercicio, Periodo.MesAcumula)

                Dim DIAS_TRABAJADOS As Integer
                ' DNOM is used whenever it is nonzero, DVIG only when DNOM is 0, and with both at
                ' 0 the count starts from 0; SEPD and DPEND are then added. The sum is stored in
                ' an Integer, so a fractional day total is rounded.
                If Concepto("DVIG").Total <> 0 And Concepto("DNOM").Total = 0 Then
                    DIAS_TRABAJADOS = Concepto("DVIG").Total
                ElseIf Concepto("DVIG").Total = 0 And Concepto("DNOM").Total <> 0 Then
                    DIAS_TRABAJADOS = Concepto("DNOM").Total
                ElseIf Concepto("DVIG").Total <> 0 And Concepto("DNOM").Total <> 0 Then
                    DIAS_TRABAJADOS = Concepto("DNOM").Total
                End If
                DIAS_TRABAJADOS = DIAS_TRABAJADOS + Concepto("SEPD").Total + Concepto("DPEND").Total

                Dim AplicaUMA As Double = IIf(Concepto("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SEMANA_EXENTO As Double = AplicaUMA * 30

                Dim PAGO_TRABAJADOR As Double = 0

                ' 45's Total is reset to 0 before either route sets it.
                mCONCEPTOS("45").Total = PAGO_TRABAJADOR

                If Concepto("45").Capturado Then
                    PAGO_TRABAJADOR = Concepto("45").Cap1
                    mCONCEPTOS("45").Total = PAGO_TRABAJADOR
                    ' In the captured route 49 is wholly exempt through EX49, while 45 itself gets
                    ' no Exento or Gravado here.
                    mCONCEPTOS("49").Total = mCONCEPTOS("45").Total
                    mCONCEPTOS("EX49").Total = PAGO_TRABAJADOR
                    mCONCEPTOS("49").Exento = PAGO_TRABAJADOR
                    mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("EX49").Total
                Else

                    Dim SEMANA_VALE As Double
                    ' A worker whose trimmed TipoTrabajador starts with S uses ValesDespensaSp;
                    ' every other type, including a blank one, uses ValesDespensaCp.
                    If Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                        SEMANA_VALE = gPARAMS02.ValesDespensaSp
                    Else
                        SEMANA_VALE = gPARAMS02.ValesDespensaCp
                    End If

                    ' Example: SueldoDiario 400, 15 days and a rate of 0.1 give 600; with a base
                    ' of 100 the ceiling is 3000, so all 600 is exempt on both 45 and 49.
                    PAGO_TRABAJADOR = Trabajador.SueldoDiario * DIAS_TRABAJADOS * SEMANA_VALE
                    mCONCEPTOS("45").Total = PAGO_TRABAJADOR

                    Dim SEMANA_TOTAL_EXENTO As Double = IIf(mCONCEPTOS("45").Total <= SEMANA_EXENTO, mCONCEPTOS("45").Total, SEMANA_EXENTO)

                    mCONCEPTOS("49").Total = mCONCEPTOS("45").Total
                    mCONCEPTOS("EX49").Total = SEMANA_TOTAL_EXENTO
                    mCONCEPTOS("49").Exento = SEMANA_TOTAL_EXENTO
                    mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento
                    mCONCEPTOS("45").Exento = SEMANA_TOTAL_EXENTO
                    mCONCEPTOS("45").Gravado = mCONCEPTOS("45").Total - SEMANA_TOTAL_EXENTO
                End If
            Catch Exp As System.Exception
                MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim() & "): " & Exp.Message)
            End Try
        End Function
        ''' <summary>
        ''' Computes concept 45A, wholly taxable and added to PGR1. Only a captured 45A yields an
        ''' amount: Cap2 directly, or Cap1 taken as a 30-day amount, prorated over the month's day
        ''' total and capped at 30 times the base; an uncaptured 45A stays at the 0 set first.
        ''' </summary>
        Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS

                    Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                    Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                    Dim PERIODO As CLS_PERIODO = mPERIODO

                    mCONCEPTOS("45A").Total = 0

                    TRABAJADOR.LoadKardexBasico()

                    Dim DiasMensuales As Double = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

                    ' The day total is DVIG + DVAC + SEPD + DPEND - DAUS + DIASO; DVAC comes from
                    ' p_20A_VacacionesProporcion, which runs earlier in ProcesarCalculoFiniquito.
                    Dim DIAS_NOMINA_MENSUAL As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    DIAS_NOMINA_MENSUAL = DIAS_NOMINA_MENSUAL - mCONCEPTOS("DAUS").Total
                    DIAS_NOMINA_MENSUAL = DIAS_NOMINA_MENSUAL + mCONCEPTOS("DIASO").Total

                    Dim DIAS_NOMINA_ACUMULADO As Double = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual
                    DIAS_NOMINA_ACUMULADO = DIAS_NOMINA_ACUMULADO - ANUALES("DAUS").AcumuladoMensual
                    DIAS_NOMINA_ACUMULADO = DIAS_NOMINA_ACUMULADO + ANUALES("DIASO").AcumuladoMensual

                    Dim TOTAL = DIAS_NOMINA_MENSUAL + DIAS_NOMINA_ACUMULADO
                    Dim mTOPE_VALES As Double

                    Dim AplicaUMA As Double = IIf(mCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mTOPE_VALES = AplicaUMA * 30
                    ' Math.Round with no mode rounds halves to even, so a ceiling of 2500.5
                    ' becomes 2500.
                    mTOPE_VALES = Math.Round(mTOPE_VALES, 0)
                    If mCONCEPTOS("45A").Capturado Then
                        If mCONCEPTOS("45A").Cap2 <> 0 Then
                            mCONCEPTOS("45A").Total = mCONCEPTOS("45A").Cap2
                        Else
                            ' Example: Cap1 1500 over 15 days gives 1500 / 30 * 15 = 750, under a
                            ' ceiling of 3000 from a base of 100. An amount given in Cap2 is not
                            ' checked against the ceiling.
                            mCONCEPTOS("45A").Total = (mCONCEPTOS("45A").Cap1 / 30) * DIAS_NOMINA_MENSUAL
                            If mCONCEPTOS("45A").Total > mTOPE_VALES Then
                                mCONCEPTOS("45A").Total = mTOPE_VALES
                            End If
                        End If
                    Else
                        '-- no se calcula automatímente
                    End If

                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("45A").Total
                    mCONCEPTOS("45A").Exento = 0
                    mCONCEPTOS("45A").Gravado = mCONCEPTOS("45A").Total - mCONCEPTOS("45A").Exento

                End With

            Catch Exp As Exception
                MessageBox.Show("p_45A_ComplementoVales : " & Exp.Message)
            End Try

        End Function

        ''' <summary>
        ''' A captured 49Y takes the first nonzero of Cap1, Cap2 and Cap3; otherwise Total is the 64
        ''' saldo when that entry exists and is left unchanged when it does not. No exempt split or
        ''' PGR1 addition is made.
        ''' </summary>
        Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

            Try
                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Y")
                    Dim mCONCEPTORS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If mSALDOS("64") IsNot Nothing Then
                            mCONCEPTO.Total = mSALDOS("64").Saldo
                        End If
                    End If

                End With

            Catch Exp As Exception
                MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & Exp.Message)
            End Try

        End Function
        ''' <summary>
        ''' Concept 49Z is set only from a capture, as the first nonzero of Cap1, Cap2 and Cap3, or
        ''' 0; an uncaptured 49Z keeps its Total.
        ''' </summary>
        Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

            Try
                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Z")
                    Dim mCONCEPTORS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If

                End With
            Catch Exp As Exception
                MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & Exp.Message)
            End Try

        End Function
        ''' <summary>
        ''' Overridable so a derived class can replace this step; the base version passes
        ''' everything, including mFINIQUITO.AplicaPagoSubs from the caller, to
        ''' MOD_FUNCIONES.CalculaISRFiniquitoIncisoC.
        ''' </summary>
        Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal AplicaPagoSubs As Boolean)
            Try

                MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

            Catch Exp As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & Exp.Message)
            End Try

        End Function
        ''' <summary>
        ''' Concept 53 is a captured Cap1 or else a copy of 45's Total, with a negative 45 taken as
        ''' 0. It runs after p_45_ValesDespensa_FIN in ProcesarCalculoFiniquito, so it reads 45 as
        ''' that method left it.
        ''' </summary>
        Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                    If mCONCEPTO("53").Capturado Then
                        mCONCEPTO("53").Total = mCONCEPTO("53").Cap1
                    Else
                        If mCONCEPTO("45").Total < 0 Then
                            mCONCEPTO("53").Total = 0
                        Else
                            mCONCEPTO("53").Total = mCONCEPTO("45").Total
                        End If

                    End If

                End With

            Catch Exp As Exception
                MessageBox.Show("d_53_VALES_DESPENSA_ : " & Exp.Message)
            End Try

        End Function
        ''' <summary>
        ''' A captured 54B takes the first nonzero cap; otherwise, when a 54 saldo exists, Total is
        ''' saldo 54 plus saldo 54A (0 when absent) plus twice concept 42, less what 54B has already
        ''' accumulated in the year. Example: 5000 + 5000 + 2 * 250 - 0 = 10500; with 10500 already
        ''' accumulated the same inputs give 0.
        ''' </summary>
        Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)


            Try
                Dim PAGO_YA_REALIZADO As Double = mANUALES("54B").AcumuladoAnual
                With mCONCEPTOS("54B")
                    Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("54B")
                    Dim mCONCEPTORS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If mSALDOS("54") IsNot Nothing Then
                            mCONCEPTO.Total = mSALDOS("54").Saldo + If(mSALDOS("54A") IsNot Nothing, mSALDOS("54A").Saldo, 0) + (mCONCEPTORS("42").Total * 2) - PAGO_YA_REALIZADO
                        End If
                    End If
                End With

            Catch Exp As Exception
                MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & Exp.Message)
            End Try

        End Function

        ''' <summary>
        ''' Concept 58 is reset to 0, then set from a captured Cap1 or, only when DVIG is nonzero,
        ''' from either the fixed gPARAMS02.CuotaSindicalMonto or a percentage of SueldoDiario over
        ''' the period's days.
        ''' </summary>
        Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim AplicaUMA As Double = IIf(mCONCEPTO("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                mCONCEPTO("58").Total = 0

                If mCONCEPTO("58").Capturado Then
                    mCONCEPTO("58").Total = mCONCEPTO("58").Cap1
                Else
                    If mCONCEPTO("DVIG").Total <> 0 Then
                        ' The fixed amount applies when category S, a nonzero amount and a company
                        ' key outside 001, 002, 003, 004, 006, 009 and 012 all hold, or, on its
                        ' own, for company 005 with a branch other than 005, which ignores
                        ' category and amount. VB And and Or evaluate every operand.
                        If (mTRA.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                        And (mTRA.ClaveCompania.Trim <> "001" And mTRA.ClaveCompania.Trim <> "002" _
                        And mTRA.ClaveCompania.Trim <> "003" And mTRA.ClaveCompania.Trim <> "004" _
                        And mTRA.ClaveCompania.Trim <> "006" And mTRA.ClaveCompania.Trim <> "012" _
                        And mTRA.ClaveCompania.Trim <> "009")) Or (mTRA.ClaveCompania.Trim = "005" And mTRA.ClaveSucursal.Trim <> "005") Then
                            mCONCEPTO("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else
                            If mTRA.CategoriaFactor.Trim = "S" Then
                                ' Example: SueldoDiario 400 gives 12 a day; DVIG 14 plus DPEND 1
                                ' less DAUS 1 gives 14 days and a Total of 168. Outside category S
                                ' the Total stays 0.
                                Dim DelPeriodo As Double = mCONCEPTO("DVIG").Total + mCONCEPTO("DPEND").Total - mCONCEPTO("DAUS").Total
                                mCONCEPTO("58").Total = (mTRA.SueldoDiario * 0.03) * DelPeriodo
                            End If
                        End If
                    End If
                End If

            Catch Exp As Exception
                MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & Exp.Message)
            End Try
        End Function

        ''' <summary>
        ''' Concept 58A applies only to companies 009 and 012, category S, with DNOM of at least 1.
        ''' A capture takes Cap1; otherwise the charge tops the month up to 69: with 40 already
        ''' accumulated the Total is 29, and at 69 or more nothing is written, so Total keeps its
        ''' earlier value.
        ''' </summary>
        Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

                If mTRA.ClaveCompania.Trim = "009" Or mTRA.ClaveCompania.Trim = "012" Then
                    If mTRA.CategoriaFactor.Trim = "S" And mCONCEPTO("DNOM").Total >= 1 Then
                        If mCONCEPTO("58A").Capturado Then
                            mCONCEPTO("58A").Total = mCONCEPTO("58A").Cap1
                        Else
                            If mANU("58A").AcumuladoMensual < 69 Then
                                mCONCEPTO("58A").Total = 69 - mANU("58A").AcumuladoMensual
                            End If

                        End If
                    End If
                End If


            Catch Exp As Exception
                MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & Exp.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same rules as d_58A_SEGURO_VIDA_CROC_FIN_ with a monthly target of 5 for concept 58B: 3
        ''' already accumulated gives a Total of 2.
        ''' </summary>
        Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

                If mTRA.ClaveCompania.Trim = "009" Or mTRA.ClaveCompania.Trim = "012" Then
                    If mTRA.CategoriaFactor.Trim = "S" And mCONCEPTO("DNOM").Total >= 1 Then
                        If mCONCEPTO("58B").Capturado Then
                            mCONCEPTO("58B").Total = mCONCEPTO("58B").Cap1
                        Else
                            If mANU("58B").AcumuladoMensual < 5 Then
                                mCONCEPTO("58B").Total = 5 - mANU("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If


            Catch Exp As Exception
                MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & Exp.Message)
            End Try
        End Function
        ''' <summary>
        ''' Concept 66 is computed only when concept 56 has a nonzero Total and is set to 0
        ''' otherwise. ProcesarCalculoFiniquito calls this only when DVIG is above 0, after
        ''' d_56_CreditoInfonavit, which it gates the same way.
        ''' </summary>
        Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try

                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim mCONCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALS As CLS_COLLECTION_CONCEPTOS = mANUALES

                If mCONCS("56").Total <> 0 Then
                    If mCONCS("66").Capturado Then
                        If mCONCS("66").Cap1 <> 0 Then
                            mCONCS("66").Total = mCONCS("66").Cap1
                        ElseIf mCONCS("66").Cap2 <> 0 Then
                            mCONCS("66").Total = mCONCS("66").Cap2
                        ElseIf mCONCS("66").Cap3 <> 0 Then
                            mCONCS("66").Total = mCONCS("66").Cap3
                        Else
                            ' With all three caps at 0 this assigns Cap1, which is 0.
                            mCONCS("66").Total = mCONCS("66").Cap1
                        End If
                    Else
                        ' An uncaptured 66 tops AcumuladoBimestral up to PolizaSeguroInfonavit: a
                        ' limit of 15 with 10 accumulated gives 5, and 15 or more accumulated
                        ' gives 0.
                        If mANUALS("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            mCONCS("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALS("66").AcumuladoBimestral
                        Else
                            mCONCS("66").Total = 0
                        End If
                    End If
                Else
                    mCONCS("66").Total = 0
                End If

            Catch Exp As Exception
                MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & Exp.Message)
            End Try
        End Function
        Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim Periodo As CLS_PERIODO = mPERIODO

                ' Concept 99 is set only from a capture, with Cap1 as Total; otherwise it keeps
                ' its earlier value.
                If mCONCEPTO("99").Capturado Then
                    mCONCEPTO("99").Total = mCONCEPTO("99").Cap1
                End If
            Catch Exp As Exception
                MessageBox.Show("d_99_SobreGiroFin_ : " & Exp.Message)
            End Try

        End Function
        Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim FECHA_INICIAL_MES As Integer = 0
                Dim FECHA_FINAL_MES As Integer = 0
                Dim mROW() As DataRow

                With mCONCEPTO

                    If mCONCEPTO("DINCAP").Capturado Then
                        mCONCEPTO("DINCAP").Total = mCONCEPTO("DINCAP").Cap1

                    Else
                        Dim mDIAS_INCAPACIDAD As Integer = 0
                        Dim FECHAINICIAL As Date
                        Dim FECHAFINAL As Date

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FECHAINICIAL = mPER.FechaCorteInicial
                            FECHAFINAL = mPER.FechaCorteFinal
                        Else
                            FECHAINICIAL = mPER.FechaInicial
                            FECHAFINAL = mPER.FechaFinal
                        End If

                        ' A FechaUltimoMov inside the window moves its start there: with a window
                        ' from day 1 to day 15 and FechaUltimoMov on day 9, only absences from day
                        ' 9 to day 15 are counted.
                        If mTRABAJADOR.FechaUltimoMov >= FECHAINICIAL And mTRABAJADOR.FechaUltimoMov <= FECHAFINAL Then
                            FECHAINICIAL = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim mTABLAX As DataTable = mTRABAJADOR.GetAusentismos
                        Dim mDT As DataRow()
                        Dim mFILTER As String
                        If mTABLAX IsNot Nothing Then
                            mFILTER = "(fecha_ausentismo>=#" & Format(FECHAINICIAL, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FECHAFINAL, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                            mDT = mTABLAX.Select(mFILTER)
                            mDIAS_INCAPACIDAD = mDT.Length
                        End If

                        mCONCEPTO("DINCAP").Total = mDIAS_INCAPACIDAD
                    End If

                End With
            Catch Exp As Exception
                MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & Exp.Message)
            End Try
        End Function

        ''' <summary>
        ''' Counts DIASF days. A capture takes Cap1; otherwise, only when PagoVigencia is "NO",
        ''' every gdtFALTAS row whose cve146 equals the trimmed worker key is counted, with quotes
        ''' in the key doubled for the filter. With any other PagoVigencia the concept is left
        ''' unchanged.
        ''' </summary>
        Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                Dim mDIAS_FALTAS As Integer = 0

                With mCONCEPTO

                    If mCONCEPTO("DIASF").Capturado Then
                        mCONCEPTO("DIASF").Total = mCONCEPTO("DIASF").Cap1
                    Else

                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim ftlTRABAJADOR As String
                            Dim mROW() As DataRow
                            Dim FECHAINICIAL As Date
                            Dim FECHAFINAL As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FECHAINICIAL = mPERIODO_.FechaCorteInicial
                                FECHAFINAL = mPERIODO_.FechaCorteFinal
                            Else
                                FECHAINICIAL = mPERIODO_.FechaInicial
                                FECHAFINAL = mPERIODO_.FechaFinal
                            End If

                            If mTRABAJADOR_.FechaUltimoMov >= FECHAINICIAL And mTRABAJADOR_.FechaUltimoMov <= FECHAFINAL Then
                                FECHAINICIAL = mTRABAJADOR_.FechaUltimoMov
                            End If

                            ftlTRABAJADOR = "(cve146='" & Replace(mTRABAJADOR_.Clave.Trim, "'", "''") & "')"
                            mROW = gdtFALTAS.Select(ftlTRABAJADOR)
                            mDIAS_FALTAS = mROW.Length
                            '-- quincenales solo se lleva 6 faltas
                            If mTRABAJADOR_.ClaveTipoNomina.Trim = "1" And mDIAS_FALTAS > 6 Then
                                mDIAS_FALTAS = 6
                            End If

                            mCONCEPTO("DIASF").Cap1 = mDIAS_FALTAS
                            mCONCEPTO("DIASF").Total = mDIAS_FALTAS

                        End If

                    End If

                End With
            Catch Exp As Exception
                MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & Exp.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets DVIG. A capture, or any nonzero Cap1, is taken as is. Otherwise it is
        ''' DiasTrabajados less DVAC, except that with PagoConfianza on, a type other than SA and a
        ''' period where IsMesFin holds, a period of at least 15 days with more than 15 worked days
        ''' is limited to 15 less DVAC. Negative results become 0.
        ''' </summary>
        Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PAGO_TRABAJADOR As Integer = 0
            Try

                If mCONCEPTO("DVIG").Cap1 <> 0 Or mCONCEPTO("DVIG").Capturado Then
                    mCONCEPTO("DVIG").Total = mCONCEPTO("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If Trabajador.TipoTrabajador.Trim() <> "SA" And Periodo.IsMesFin Then
                            ' Example: Dias 16, DiasTrabajados 16 and DVAC 3 give 15 - 3 = 12;
                            ' with DiasTrabajados 14 the result is 14 - 3 = 11.
                            If Periodo.Dias >= 15 And Trabajador.DiasTrabajados > 15 Then
                                mCONCEPTO("DVIG").Total = 15 - mCONCEPTO("DVAC").Total
                            Else
                                mCONCEPTO("DVIG").Total = Trabajador.DiasTrabajados - mCONCEPTO("DVAC").Total
                            End If
                        Else
                            mCONCEPTO("DVIG").Total = Trabajador.DiasTrabajados - mCONCEPTO("DVAC").Total
                        End If
                    Else
                        mCONCEPTO("DVIG").Total = Trabajador.DiasTrabajados - mCONCEPTO("DVAC").Total
                    End If
                End If
                If mCONCEPTO("DVIG").Total < 0 Then
                    mCONCEPTO("DVIG").Total = 0
                End If
            Catch Exp As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim() & "): " & Exp.Message)
            End Try
        End Function

        ''' <summary>
        ''' Counts DAUS as the GetAusentismos rows of types F, I, O, P, R, S and PE between the
        ''' period's corte dates, then subtracts that count from DVIG, floored at 0. DVIG must
        ''' already be set, and a second call would subtract the same absences again.
        ''' </summary>
        Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Mper As CLS_PERIODO = mPERIODO
            Try
                Dim ftlMes As String
                Dim mROW() As DataRow


                Dim mDIAS_AUSENTISMO As Integer

                Dim mTABLE As DataTable = mTRABAJADOR_.GetAusentismos
                If mTABLE IsNot Nothing Then
                    ftlMes = "(fecha_ausentismo>=#" & Format(Mper.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Mper.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    mROW = mTABLE.Select(ftlMes)
                    mDIAS_AUSENTISMO = mROW.Length
                End If

                mCONCEPTO("DAUS").Total = 0
                mCONCEPTO("DAUS").Total = mDIAS_AUSENTISMO
                mCONCEPTO("DVIG").Total -= mCONCEPTO("DAUS").Total
                '-- NO VAYA HA QUE
                If mCONCEPTO("DVIG").Total < 0 Then
                    mCONCEPTO("DVIG").Total = 0
                End If

            Catch Exp As Exception
                MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & Exp.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets TOTA to PERC minus DEDU rounded to a whole number and moves the difference into
        ''' REDO, which is added to DEDU so that PERC minus DEDU equals the rounded net. Example:
        ''' 1234.56 rounds to 1235, REDO is -0.44 and DEDU drops by 0.44. Math.Round rounds halves
        ''' to even, so 1234.50 gives 1234 with REDO 0.50.
        ''' </summary>
        Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    mCONCEPTOS("TOTA").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total

                    Dim REDONDEO = Math.Round(mCONCEPTOS("TOTA").Total, 0)
                    Dim REDONDEO_ = mCONCEPTOS("TOTA").Total - REDONDEO
                    REDONDEO_ = Math.Round(REDONDEO_, 2)
                    mCONCEPTOS("REDO").Total = REDONDEO_

                    mCONCEPTOS("TOTA").Total = REDONDEO

                    mCONCEPTOS("DEDU").Total += mCONCEPTOS("REDO").Total

                End With

            Catch Exp As Exception
                MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & Exp.Message)
            End Try

        End Function

        ''' <summary>
        ''' Delegates to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ with the same worker, period and
        ''' concept collection.
        ''' </summary>
        Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Catch Exp As Exception
                MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & Exp.Message)
            End Try
        End Function


        ''' <summary>
        ''' Runs the full calculation for one worker over the shared collections: day counters,
        ''' perception concepts, fnAplicaPercepciones, the PERC, EXEN and PGR1 totals,
        ''' fnAplicaSaldoSyDeducciones, deductions, provisions and final totals. Each step reads
        ''' values earlier ones wrote, so moving a call changes results; for example p_20A must
        ''' precede p_21 and p_45A, and p_44 must precede p_44A.
        ''' </summary>
        Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                                   ByVal LiqPrestamos As Boolean)

            Try

                ' The day counters run first because later methods in this class read DVIG, DNOM,
                ' DVAC and DAUS from the collection.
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


                If mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim() <> "6" Then
                End If

                p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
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
                ' p_10_HORAS_EXTRAS_FIN adds taxable overtime shares into PGR1, well before
                ' c_PGR1_PERCEPCION_GRAVADA_ is called.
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
                ' p_20A_VacacionesProporcion overwrites DVAC and seeds concept 21, which
                ' p_21_PRIMA_VACACIONAL_FIN_ reads two calls later to choose its variant.
                p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '-----27
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'ayuda de transporte
                p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'ayuda de defuncion
                p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                '29 
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'bono productividad
                p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'otras percepciones
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '-----30
                p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '-----32
                p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ''-----32B GRATIFICACION RETIRO
                p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ''-----33 
                p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' Runs once 32, 32A, 32B and 33 are computed; among these, only 32A sets its own
                ' Exento and Gravado.
                c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ''-----40
                p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ adds 40B into PGR1 before
                ' p_41C_PREMIO_ASISTENCIA_CC_FIN_, a few calls later, can rewrite 40B.
                p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                '-----41
                p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                ' p_45_ValesDespensa_FIN resets and recomputes 45 and 49; d_53_VALES_DESPENSA_FIN
                ' later copies 45's Total into 53.
                p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '49
                p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

                '50
                p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '------------
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'CALCULAMOS PERCEPCION GRAVADA
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                '-------
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                '-------
                d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                ' Runs after p_45_ValesDespensa_FIN, so 53 copies the 45 Total computed in this
                ' same run.
                d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'FondoAhorro
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_56_CreditoInfonavit and d_66_SEGURO_VIVIENDA_FIN_ run only with DVIG above 0;
                ' with no DVIG days concept 66 is neither computed nor reset by this sequence.
                If mCONCEPTOS("DVIG").Total > 0 Then
                    d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If

                d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' d_58 reads DVIG, and d_58A and d_58B read DNOM, as the day counters above left
                ' them.
                d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                If mCONCEPTOS("DVIG").Total > 0 Then
                    d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                ' c_PERC_PERCEPCIONES_ is called a second time, after every deduction and
                ' provision step, ahead of c_DEDU_DEDUCCIONES_ and c_CHEQ_NOMINA_ELECTRONICA_.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            Catch Exp As Exception
                ' An exception that reaches here stops the remaining calls; the methods defined in
                ' this class catch their own exceptions, so a failure inside one of them does not
                ' end the sequence.
                MessageBox.Show("ProcesarCalculoFiniquito : " & Exp.Message)
            End Try

        End Sub

    End Class


End Namespace
